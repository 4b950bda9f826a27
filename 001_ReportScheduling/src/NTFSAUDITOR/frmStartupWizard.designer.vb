Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStartupWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartupWizard))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.HeaderSeparator = New System.Windows.Forms.GroupBox()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HeaderDescriptionLabel = New System.Windows.Forms.Label()
        Me.HeaderPictureBox = New System.Windows.Forms.PictureBox()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.EmptyPanel = New System.Windows.Forms.Panel()
        Me.WelcomeLabel = New System.Windows.Forms.Label()
        Me.EmptyDetailsLabel = New System.Windows.Forms.Label()
        Me.FooterSeparator = New System.Windows.Forms.GroupBox()
        Me.ShowAtStartupCheckBox = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.FinishButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.BackButton = New System.Windows.Forms.Button()
        Me.FirstToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SecondToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.EnumerationPanel = New System.Windows.Forms.Panel()
        Me.ActiveDirectoryDescriptionLabel = New System.Windows.Forms.Label()
        Me.NetBrowserDescriptionLabel = New System.Windows.Forms.Label()
        Me.NetBrowserRadioButton = New System.Windows.Forms.RadioButton()
        Me.ActiveDirectoryRadioButton = New System.Windows.Forms.RadioButton()
        Me.ConnectionManagerPanel = New System.Windows.Forms.Panel()
        Me.ConnectionsGrid = New System.Windows.Forms.DataGridView()
        Me.DomainNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionToolStrip = New System.Windows.Forms.ToolStrip()
        Me.newconnection = New System.Windows.Forms.ToolStripButton()
        Me.NewConnectionSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editconnection = New System.Windows.Forms.ToolStripButton()
        Me.EditConnectionSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.deleteconnection = New System.Windows.Forms.ToolStripButton()
        Me.DeleteConnectionSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectButton = New System.Windows.Forms.ToolStripButton()
        Me.ConnectSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AddForestButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshConnectionsButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ForestSettingsPanel = New System.Windows.Forms.Panel()
        Me.ForestGrid = New System.Windows.Forms.DataGridView()
        Me.ForestListNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DomainControllerNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestUserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestPasswordColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestConnectionStatusColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ForestToolStrip = New System.Windows.Forms.ToolStrip()
        Me.newforest = New System.Windows.Forms.ToolStripButton()
        Me.NewForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.editForest = New System.Windows.Forms.ToolStripButton()
        Me.EditForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteForest = New System.Windows.Forms.ToolStripButton()
        Me.DeleteForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshForestButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshForestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectForestButton = New System.Windows.Forms.ToolStripButton()
        Me.SqlPanel = New System.Windows.Forms.Panel()
        Me.SqlSettingsGroup = New System.Windows.Forms.GroupBox()
        Me.SqlPasswordTextBox = New System.Windows.Forms.TextBox()
        Me.SqlUserNameComboBox = New System.Windows.Forms.ComboBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.SqlAuthRadioButton = New System.Windows.Forms.RadioButton()
        Me.WindowsAuthRadioButton = New System.Windows.Forms.RadioButton()
        Me.AuthenticationModeLabel = New System.Windows.Forms.Label()
        Me.AuthenticationPictureBox = New System.Windows.Forms.PictureBox()
        Me.SqlServerGroup = New System.Windows.Forms.GroupBox()
        Me.SqlServerNameTextBox = New System.Windows.Forms.TextBox()
        Me.SqlServerExampleLabel = New System.Windows.Forms.Label()
        Me.SqlServerLabel = New System.Windows.Forms.Label()
        Me.DatabaseTypePanel = New System.Windows.Forms.Panel()
        Me.MdbDatabaseRadioButton = New System.Windows.Forms.RadioButton()
        Me.SqlDatabaseRadioButton = New System.Windows.Forms.RadioButton()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EmptyPanel.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.EnumerationPanel.SuspendLayout()
        Me.ConnectionManagerPanel.SuspendLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConnectionToolStrip.SuspendLayout()
        Me.ForestSettingsPanel.SuspendLayout()
        CType(Me.ForestGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ForestToolStrip.SuspendLayout()
        Me.SqlPanel.SuspendLayout()
        Me.SqlSettingsGroup.SuspendLayout()
        CType(Me.AuthenticationPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseTypePanel.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderSeparator
        '
        Me.HeaderSeparator.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderSeparator.Location = New System.Drawing.Point(0, 108)
        Me.HeaderSeparator.Name = "GroupBox4"
        Me.HeaderSeparator.Size = New System.Drawing.Size(580, 5)
        Me.HeaderSeparator.TabIndex = 5
        Me.HeaderSeparator.TabStop = False
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.HeaderDescriptionLabel)
        Me.HeaderPanel.Controls.Add(Me.HeaderPictureBox)
        Me.HeaderPanel.Controls.Add(Me.HeaderLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(580, 108)
        Me.HeaderPanel.TabIndex = 3
        '
        'HeaderDescriptionLabel
        '
        Me.HeaderDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderDescriptionLabel.Location = New System.Drawing.Point(3, 24)
        Me.HeaderDescriptionLabel.Name = "lblHeaderDescription"
        Me.HeaderDescriptionLabel.Size = New System.Drawing.Size(525, 84)
        Me.HeaderDescriptionLabel.TabIndex = 2
        Me.HeaderDescriptionLabel.Text = "Label7"
        '
        'HeaderPictureBox
        '
        Me.HeaderPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.HeaderPictureBox.Dock = System.Windows.Forms.DockStyle.Right
        Me.HeaderPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.HeaderPictureBox.Location = New System.Drawing.Point(534, 0)
        Me.HeaderPictureBox.Name = "PictureBox1"
        Me.HeaderPictureBox.Size = New System.Drawing.Size(46, 108)
        Me.HeaderPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.HeaderPictureBox.TabIndex = 0
        Me.HeaderPictureBox.TabStop = False
        '
        'HeaderLabel
        '
        Me.HeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(3, 4)
        Me.HeaderLabel.Name = "lblHeader"
        Me.HeaderLabel.Size = New System.Drawing.Size(525, 20)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.Text = "Label6"
        '
        'EmptyPanel
        '
        Me.EmptyPanel.Controls.Add(Me.WelcomeLabel)
        Me.EmptyPanel.Controls.Add(Me.EmptyDetailsLabel)
        Me.EmptyPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyPanel.Location = New System.Drawing.Point(0, 113)
        Me.EmptyPanel.Name = "pnlEmpty"
        Me.EmptyPanel.Size = New System.Drawing.Size(580, 279)
        Me.EmptyPanel.TabIndex = 29
        '
        'WelcomeLabel
        '
        Me.WelcomeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WelcomeLabel.Location = New System.Drawing.Point(43, 26)
        Me.WelcomeLabel.Name = "Label1"
        Me.WelcomeLabel.Size = New System.Drawing.Size(381, 118)
        Me.WelcomeLabel.TabIndex = 8
        Me.WelcomeLabel.Text = "This wizard allows you to configure the following:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " 1. Database Settings" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " 2. Computer Enumeration" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " 3" & _
            ". Domain Credentials"
        '
        'EmptyDetailsLabel
        '
        Me.EmptyDetailsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmptyDetailsLabel.Location = New System.Drawing.Point(19, 53)
        Me.EmptyDetailsLabel.Name = "lblemptydetails"
        Me.EmptyDetailsLabel.Size = New System.Drawing.Size(495, 40)
        Me.EmptyDetailsLabel.TabIndex = 0
        '
        'FooterSeparator
        '
        Me.FooterSeparator.Location = New System.Drawing.Point(3, 10)
        Me.FooterSeparator.Name = "GroupBox5"
        Me.FooterSeparator.Size = New System.Drawing.Size(587, 3)
        Me.FooterSeparator.TabIndex = 6
        Me.FooterSeparator.TabStop = False
        '
        'ShowAtStartupCheckBox
        '
        Me.ShowAtStartupCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ShowAtStartupCheckBox.Location = New System.Drawing.Point(3, 21)
        Me.ShowAtStartupCheckBox.Name = "chkStartup"
        Me.ShowAtStartupCheckBox.Size = New System.Drawing.Size(104, 24)
        Me.ShowAtStartupCheckBox.TabIndex = 5
        Me.ShowAtStartupCheckBox.Text = "Show at startup"
        Me.ShowAtStartupCheckBox.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(496, 20)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Clos&e"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'FinishButton
        '
        Me.FinishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FinishButton.Location = New System.Drawing.Point(415, 21)
        Me.FinishButton.Name = "cmdFinish"
        Me.FinishButton.Size = New System.Drawing.Size(75, 24)
        Me.FinishButton.TabIndex = 2
        Me.FinishButton.Text = "Fini&sh"
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(334, 20)
        Me.NextButton.Name = "cmdNext"
        Me.NextButton.Size = New System.Drawing.Size(75, 24)
        Me.NextButton.TabIndex = 1
        Me.NextButton.Text = "&Next >"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'BackButton
        '
        Me.BackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackButton.Location = New System.Drawing.Point(253, 20)
        Me.BackButton.Name = "cmdBack"
        Me.BackButton.Size = New System.Drawing.Size(75, 24)
        Me.BackButton.TabIndex = 0
        Me.BackButton.Text = "< Bac&k"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'FirstToolTip
        '
        Me.FirstToolTip.AutomaticDelay = 100
        Me.FirstToolTip.BackColor = System.Drawing.Color.AliceBlue
        Me.FirstToolTip.IsBalloon = True
        Me.FirstToolTip.StripAmpersands = True
        Me.FirstToolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.FirstToolTip.ToolTipTitle = "NTFS Security Auditor Settings"
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.EnumerationPanel)
        Me.ContentPanel.Controls.Add(Me.ConnectionManagerPanel)
        Me.ContentPanel.Controls.Add(Me.EmptyPanel)
        Me.ContentPanel.Controls.Add(Me.ForestSettingsPanel)
        Me.ContentPanel.Controls.Add(Me.SqlPanel)
        Me.ContentPanel.Controls.Add(Me.FooterPanel)
        Me.ContentPanel.Controls.Add(Me.HeaderSeparator)
        Me.ContentPanel.Controls.Add(Me.HeaderPanel)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ContentPanel.Name = "Panel3"
        Me.ContentPanel.Size = New System.Drawing.Size(580, 441)
        Me.ContentPanel.TabIndex = 9
        '
        'EnumerationPanel
        '
        Me.EnumerationPanel.Controls.Add(Me.ActiveDirectoryDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.NetBrowserDescriptionLabel)
        Me.EnumerationPanel.Controls.Add(Me.NetBrowserRadioButton)
        Me.EnumerationPanel.Controls.Add(Me.ActiveDirectoryRadioButton)
        Me.EnumerationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EnumerationPanel.Location = New System.Drawing.Point(0, 113)
        Me.EnumerationPanel.Name = "pnlEnumeration"
        Me.EnumerationPanel.Size = New System.Drawing.Size(580, 279)
        Me.EnumerationPanel.TabIndex = 33
        '
        'ActiveDirectoryDescriptionLabel
        '
        Me.ActiveDirectoryDescriptionLabel.Location = New System.Drawing.Point(75, 138)
        Me.ActiveDirectoryDescriptionLabel.Name = "lblADDesc"
        Me.ActiveDirectoryDescriptionLabel.Size = New System.Drawing.Size(404, 52)
        Me.ActiveDirectoryDescriptionLabel.TabIndex = 3
        Me.ActiveDirectoryDescriptionLabel.Text = "Queries your Directory Server to enumerate its computers. This option requires Do" & _
            "main Administrator privilege to connect to your domain controller. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'NetBrowserDescriptionLabel
        '
        Me.NetBrowserDescriptionLabel.Location = New System.Drawing.Point(75, 46)
        Me.NetBrowserDescriptionLabel.Name = "lblNetBrowserDesc"
        Me.NetBrowserDescriptionLabel.Size = New System.Drawing.Size(403, 53)
        Me.NetBrowserDescriptionLabel.TabIndex = 2
        Me.NetBrowserDescriptionLabel.Text = resources.GetString("lblNetBrowserDesc.Text")
        '
        'NetBrowserRadioButton
        '
        Me.NetBrowserRadioButton.AutoSize = True
        Me.NetBrowserRadioButton.Location = New System.Drawing.Point(46, 25)
        Me.NetBrowserRadioButton.Name = "optNetBrowser"
        Me.NetBrowserRadioButton.Size = New System.Drawing.Size(172, 17)
        Me.NetBrowserRadioButton.TabIndex = 1
        Me.NetBrowserRadioButton.Text = "Use Computer Browser Service"
        Me.NetBrowserRadioButton.UseVisualStyleBackColor = True
        '
        'ActiveDirectoryRadioButton
        '
        Me.ActiveDirectoryRadioButton.AutoSize = True
        Me.ActiveDirectoryRadioButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActiveDirectoryRadioButton.Location = New System.Drawing.Point(46, 115)
        Me.ActiveDirectoryRadioButton.Name = "optAD"
        Me.ActiveDirectoryRadioButton.Size = New System.Drawing.Size(166, 17)
        Me.ActiveDirectoryRadioButton.TabIndex = 0
        Me.ActiveDirectoryRadioButton.Text = "Use Active Directory Services"
        Me.ActiveDirectoryRadioButton.UseVisualStyleBackColor = True
        '
        'ConnectionManagerPanel
        '
        Me.ConnectionManagerPanel.Controls.Add(Me.ConnectionsGrid)
        Me.ConnectionManagerPanel.Controls.Add(Me.ConnectionToolStrip)
        Me.ConnectionManagerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionManagerPanel.Location = New System.Drawing.Point(0, 113)
        Me.ConnectionManagerPanel.Name = "pnlConMGR"
        Me.ConnectionManagerPanel.Size = New System.Drawing.Size(580, 279)
        Me.ConnectionManagerPanel.TabIndex = 32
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
        Me.ConnectionsGrid.Size = New System.Drawing.Size(580, 254)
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
        'ConnectionToolStrip
        '
        Me.ConnectionToolStrip.CanOverflow = False
        Me.ConnectionToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ConnectionToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newconnection, Me.NewConnectionSeparator, Me.editconnection, Me.EditConnectionSeparator, Me.deleteconnection, Me.DeleteConnectionSeparator, Me.ConnectButton, Me.ConnectSeparator, Me.AddForestButton, Me.RefreshConnectionsButton, Me.RefreshSeparator})
        Me.ConnectionToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ConnectionToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ConnectionToolStrip.Name = "ConMgrOptions"
        Me.ConnectionToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ConnectionToolStrip.Size = New System.Drawing.Size(580, 25)
        Me.ConnectionToolStrip.TabIndex = 0
        Me.ConnectionToolStrip.TabStop = True
        Me.ConnectionToolStrip.Text = "ToolStrip1"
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
        'ConnectSeparator
        '
        Me.ConnectSeparator.Name = "ToolStripSeparator1"
        Me.ConnectSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'AddForestButton
        '
        Me.AddForestButton.Image = CType(resources.GetObject("tsbAddForest.Image"), System.Drawing.Image)
        Me.AddForestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddForestButton.Name = "tsbAddForest"
        Me.AddForestButton.Size = New System.Drawing.Size(157, 22)
        Me.AddForestButton.Text = "Add domains from forest..."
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
        'RefreshSeparator
        '
        Me.RefreshSeparator.Name = "ToolStripSeparator5"
        Me.RefreshSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'ForestSettingsPanel
        '
        Me.ForestSettingsPanel.Controls.Add(Me.ForestGrid)
        Me.ForestSettingsPanel.Controls.Add(Me.ForestToolStrip)
        Me.ForestSettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ForestSettingsPanel.Location = New System.Drawing.Point(0, 113)
        Me.ForestSettingsPanel.Name = "pnlForestSettings"
        Me.ForestSettingsPanel.Size = New System.Drawing.Size(580, 279)
        Me.ForestSettingsPanel.TabIndex = 30
        '
        'ForestGrid
        '
        Me.ForestGrid.AllowUserToAddRows = False
        Me.ForestGrid.AllowUserToDeleteRows = False
        Me.ForestGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ForestGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.ForestGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ForestGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ForestListNameColumn, Me.DomainControllerNameColumn, Me.ForestUserNameColumn, Me.ForestPasswordColumn, Me.ForestConnectionStatusColumn})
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
        Me.ForestGrid.Size = New System.Drawing.Size(580, 254)
        Me.ForestGrid.TabIndex = 121
        Me.ForestGrid.TabStop = False
        '
        'ForestListNameColumn
        '
        Me.ForestListNameColumn.HeaderText = "Forest Name"
        Me.ForestListNameColumn.Name = "ForestName1"
        Me.ForestListNameColumn.ReadOnly = True
        '
        'DomainControllerNameColumn
        '
        Me.DomainControllerNameColumn.HeaderText = "DC Name"
        Me.DomainControllerNameColumn.Name = "forestDCName"
        Me.DomainControllerNameColumn.ReadOnly = True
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
        'ForestToolStrip
        '
        Me.ForestToolStrip.CanOverflow = False
        Me.ForestToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ForestToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newforest, Me.NewForestSeparator, Me.editForest, Me.EditForestSeparator, Me.DeleteForest, Me.DeleteForestSeparator, Me.RefreshForestButton, Me.RefreshForestSeparator, Me.ConnectForestButton})
        Me.ForestToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ForestToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ForestToolStrip.Name = "forestMGROptions"
        Me.ForestToolStrip.Size = New System.Drawing.Size(580, 25)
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
        'SqlPanel
        '
        Me.SqlPanel.Controls.Add(Me.SqlSettingsGroup)
        Me.SqlPanel.Controls.Add(Me.DatabaseTypePanel)
        Me.SqlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SqlPanel.Location = New System.Drawing.Point(0, 113)
        Me.SqlPanel.Name = "pnlSQL"
        Me.SqlPanel.Size = New System.Drawing.Size(580, 279)
        Me.SqlPanel.TabIndex = 31
        '
        'SqlSettingsGroup
        '
        Me.SqlSettingsGroup.Controls.Add(Me.SqlPasswordTextBox)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlUserNameComboBox)
        Me.SqlSettingsGroup.Controls.Add(Me.PasswordLabel)
        Me.SqlSettingsGroup.Controls.Add(Me.UserNameLabel)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlAuthRadioButton)
        Me.SqlSettingsGroup.Controls.Add(Me.WindowsAuthRadioButton)
        Me.SqlSettingsGroup.Controls.Add(Me.AuthenticationModeLabel)
        Me.SqlSettingsGroup.Controls.Add(Me.AuthenticationPictureBox)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlServerGroup)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlServerNameTextBox)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlServerExampleLabel)
        Me.SqlSettingsGroup.Controls.Add(Me.SqlServerLabel)
        Me.SqlSettingsGroup.Location = New System.Drawing.Point(46, 61)
        Me.SqlSettingsGroup.Name = "GroupBox1"
        Me.SqlSettingsGroup.Size = New System.Drawing.Size(456, 214)
        Me.SqlSettingsGroup.TabIndex = 49
        Me.SqlSettingsGroup.TabStop = False
        '
        'SqlPasswordTextBox
        '
        Me.SqlPasswordTextBox.Location = New System.Drawing.Point(184, 188)
        Me.SqlPasswordTextBox.Name = "txtSQLPassword"
        Me.SqlPasswordTextBox.Size = New System.Drawing.Size(194, 20)
        Me.SqlPasswordTextBox.TabIndex = 59
        Me.SqlPasswordTextBox.UseSystemPasswordChar = True
        '
        'SqlUserNameComboBox
        '
        Me.SqlUserNameComboBox.FormattingEnabled = True
        Me.SqlUserNameComboBox.Location = New System.Drawing.Point(184, 157)
        Me.SqlUserNameComboBox.Name = "cboSQLUserName"
        Me.SqlUserNameComboBox.Size = New System.Drawing.Size(194, 21)
        Me.SqlUserNameComboBox.TabIndex = 58
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(122, 191)
        Me.PasswordLabel.Name = "Label4"
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 57
        Me.PasswordLabel.Text = "Password:"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.Location = New System.Drawing.Point(115, 160)
        Me.UserNameLabel.Name = "Label3"
        Me.UserNameLabel.Size = New System.Drawing.Size(63, 13)
        Me.UserNameLabel.TabIndex = 56
        Me.UserNameLabel.Text = "User Name:"
        Me.UserNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SqlAuthRadioButton
        '
        Me.SqlAuthRadioButton.AutoSize = True
        Me.SqlAuthRadioButton.Location = New System.Drawing.Point(77, 124)
        Me.SqlAuthRadioButton.Name = "optSqlAuth"
        Me.SqlAuthRadioButton.Size = New System.Drawing.Size(151, 17)
        Me.SqlAuthRadioButton.TabIndex = 55
        Me.SqlAuthRadioButton.Text = "SQL Server Authentication"
        Me.SqlAuthRadioButton.UseVisualStyleBackColor = True
        '
        'WindowsAuthRadioButton
        '
        Me.WindowsAuthRadioButton.AutoSize = True
        Me.WindowsAuthRadioButton.Location = New System.Drawing.Point(77, 100)
        Me.WindowsAuthRadioButton.Name = "optWinAuth"
        Me.WindowsAuthRadioButton.Size = New System.Drawing.Size(263, 17)
        Me.WindowsAuthRadioButton.TabIndex = 54
        Me.WindowsAuthRadioButton.Text = "Windows Authentication (Currently logged on user)"
        Me.WindowsAuthRadioButton.UseVisualStyleBackColor = True
        '
        'AuthenticationModeLabel
        '
        Me.AuthenticationModeLabel.AutoSize = True
        Me.AuthenticationModeLabel.Location = New System.Drawing.Point(55, 82)
        Me.AuthenticationModeLabel.Name = "Label2"
        Me.AuthenticationModeLabel.Size = New System.Drawing.Size(108, 13)
        Me.AuthenticationModeLabel.TabIndex = 53
        Me.AuthenticationModeLabel.Text = "Authentication Mode:"
        '
        'AuthenticationPictureBox
        '
        Me.AuthenticationPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.AuthenticationPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.AuthenticationPictureBox.Location = New System.Drawing.Point(33, 77)
        Me.AuthenticationPictureBox.Name = "PictureBox2"
        Me.AuthenticationPictureBox.Size = New System.Drawing.Size(16, 21)
        Me.AuthenticationPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.AuthenticationPictureBox.TabIndex = 52
        Me.AuthenticationPictureBox.TabStop = False
        '
        'SqlServerGroup
        '
        Me.SqlServerGroup.Location = New System.Drawing.Point(32, 69)
        Me.SqlServerGroup.Name = "GroupBox2"
        Me.SqlServerGroup.Size = New System.Drawing.Size(377, 2)
        Me.SqlServerGroup.TabIndex = 51
        Me.SqlServerGroup.TabStop = False
        Me.SqlServerGroup.Text = "GroupBox2"
        '
        'SqlServerNameTextBox
        '
        Me.SqlServerNameTextBox.Location = New System.Drawing.Point(99, 26)
        Me.SqlServerNameTextBox.Name = "txtSQLSerName"
        Me.SqlServerNameTextBox.Size = New System.Drawing.Size(279, 20)
        Me.SqlServerNameTextBox.TabIndex = 50
        '
        'SqlServerExampleLabel
        '
        Me.SqlServerExampleLabel.AutoSize = True
        Me.SqlServerExampleLabel.Location = New System.Drawing.Point(103, 50)
        Me.SqlServerExampleLabel.Name = "lblsqleg"
        Me.SqlServerExampleLabel.Size = New System.Drawing.Size(96, 13)
        Me.SqlServerExampleLabel.TabIndex = 49
        Me.SqlServerExampleLabel.Text = "e.g., MSSQLSRV1"
        '
        'SqlServerLabel
        '
        Me.SqlServerLabel.AutoSize = True
        Me.SqlServerLabel.Location = New System.Drawing.Point(28, 29)
        Me.SqlServerLabel.Name = "lblSqlServer"
        Me.SqlServerLabel.Size = New System.Drawing.Size(65, 13)
        Me.SqlServerLabel.TabIndex = 48
        Me.SqlServerLabel.Text = "SQL Server:"
        Me.SqlServerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DatabaseTypePanel
        '
        Me.DatabaseTypePanel.Controls.Add(Me.MdbDatabaseRadioButton)
        Me.DatabaseTypePanel.Controls.Add(Me.SqlDatabaseRadioButton)
        Me.DatabaseTypePanel.Location = New System.Drawing.Point(6, 3)
        Me.DatabaseTypePanel.Name = "Panel2"
        Me.DatabaseTypePanel.Size = New System.Drawing.Size(417, 55)
        Me.DatabaseTypePanel.TabIndex = 48
        '
        'MdbDatabaseRadioButton
        '
        Me.MdbDatabaseRadioButton.AutoSize = True
        Me.MdbDatabaseRadioButton.Location = New System.Drawing.Point(7, 10)
        Me.MdbDatabaseRadioButton.Name = "optMDBDatabase"
        Me.MdbDatabaseRadioButton.Size = New System.Drawing.Size(101, 17)
        Me.MdbDatabaseRadioButton.TabIndex = 13
        Me.MdbDatabaseRadioButton.Text = "Use MS Access"
        Me.MdbDatabaseRadioButton.UseVisualStyleBackColor = True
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
        'FooterPanel
        '
        Me.FooterPanel.Controls.Add(Me.cmdCancel)
        Me.FooterPanel.Controls.Add(Me.ShowAtStartupCheckBox)
        Me.FooterPanel.Controls.Add(Me.FinishButton)
        Me.FooterPanel.Controls.Add(Me.FooterSeparator)
        Me.FooterPanel.Controls.Add(Me.NextButton)
        Me.FooterPanel.Controls.Add(Me.BackButton)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FooterPanel.Location = New System.Drawing.Point(0, 392)
        Me.FooterPanel.Name = "Panel4"
        Me.FooterPanel.Size = New System.Drawing.Size(580, 49)
        Me.FooterPanel.TabIndex = 0
        '
        'frmStartupWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(580, 441)
        Me.Controls.Add(Me.ContentPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStartupWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NTFS Security Auditor Configuration Wizard"
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EmptyPanel.ResumeLayout(False)
        Me.ContentPanel.ResumeLayout(False)
        Me.EnumerationPanel.ResumeLayout(False)
        Me.EnumerationPanel.PerformLayout()
        Me.ConnectionManagerPanel.ResumeLayout(False)
        Me.ConnectionManagerPanel.PerformLayout()
        CType(Me.ConnectionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConnectionToolStrip.ResumeLayout(False)
        Me.ConnectionToolStrip.PerformLayout()
        Me.ForestSettingsPanel.ResumeLayout(False)
        Me.ForestSettingsPanel.PerformLayout()
        CType(Me.ForestGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ForestToolStrip.ResumeLayout(False)
        Me.ForestToolStrip.PerformLayout()
        Me.SqlPanel.ResumeLayout(False)
        Me.SqlSettingsGroup.ResumeLayout(False)
        Me.SqlSettingsGroup.PerformLayout()
        CType(Me.AuthenticationPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseTypePanel.ResumeLayout(False)
        Me.DatabaseTypePanel.PerformLayout()
        Me.FooterPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents FinishButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents EmptyPanel As System.Windows.Forms.Panel
    Friend WithEvents EmptyDetailsLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents HeaderDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents FirstToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SecondToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HeaderSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents ShowAtStartupCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FooterSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents WelcomeLabel As System.Windows.Forms.Label
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents EnumerationPanel As System.Windows.Forms.Panel
    Friend WithEvents ActiveDirectoryDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NetBrowserDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NetBrowserRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ActiveDirectoryRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ConnectionManagerPanel As System.Windows.Forms.Panel
    Friend WithEvents ConnectionsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents DomainNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents newconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewConnectionSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditConnectionSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents deleteconnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteConnectionSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshConnectionsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SqlPanel As System.Windows.Forms.Panel
    Friend WithEvents SqlSettingsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SqlPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlUserNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents SqlAuthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents WindowsAuthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AuthenticationModeLabel As System.Windows.Forms.Label
    Friend WithEvents AuthenticationPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents SqlServerGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SqlServerNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SqlServerExampleLabel As System.Windows.Forms.Label
    Friend WithEvents SqlServerLabel As System.Windows.Forms.Label
    Friend WithEvents DatabaseTypePanel As System.Windows.Forms.Panel
    Friend WithEvents MdbDatabaseRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SqlDatabaseRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ForestSettingsPanel As System.Windows.Forms.Panel
    Friend WithEvents ForestGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ForestListNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DomainControllerNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestUserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestPasswordColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestConnectionStatusColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents newforest As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewForestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditForestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshForestSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectForestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
End Class
End Namespace
