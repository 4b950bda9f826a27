Namespace ReportScheduling
Partial Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccountSelectionForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Frame10 = New System.Windows.Forms.GroupBox()
        Me.cmdPreview = New System.Windows.Forms.Button()
        Me.cmdExport = New System.Windows.Forms.Button()
        Me.ImgListTvw = New System.Windows.Forms.ImageList(Me._components)
        Me.frFolders = New System.Windows.Forms.Panel()
        Me.cmdImportFolderUNCPathFromFile = New System.Windows.Forms.Button()
        Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox()
        Me.chkSelectAllFolders = New System.Windows.Forms.CheckBox()
        Me.cmdEditFolderSettings = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.cmdAddFolder = New System.Windows.Forms.Button()
        Me.lvwFolders = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.frStatus = New System.Windows.Forms.Panel()
        Me.txtCurrentlyProcessedFolderName = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.frSettings = New System.Windows.Forms.Panel()
        Me.ResultGrid = New System.Windows.Forms.DataGridView()
        Me.ResultTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.frInput = New System.Windows.Forms.Panel()
        Me.tvwInput = New System.Windows.Forms.TreeView()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.frGroupsList = New System.Windows.Forms.Panel()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.Frame_2 = New System.Windows.Forms.GroupBox()
        Me.Frame2 = New System.Windows.Forms.Panel()
        Me.txtDomName = New System.Windows.Forms.TextBox()
        Me.optDom0 = New System.Windows.Forms.RadioButton()
        Me.optDom1 = New System.Windows.Forms.RadioButton()
        Me.lblName = New System.Windows.Forms.Label()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.txtAcctName = New System.Windows.Forms.TextBox()
        Me.optAcctType2 = New System.Windows.Forms.RadioButton()
        Me.optAcctType1 = New System.Windows.Forms.RadioButton()
        Me.optAcctType0 = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.tvwAccounts = New System.Windows.Forms.TreeView()
        Me.frServer = New System.Windows.Forms.Panel()
        Me.optDomServers0 = New System.Windows.Forms.RadioButton()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.optDomServers2 = New System.Windows.Forms.RadioButton()
        Me.optDomServers1 = New System.Windows.Forms.RadioButton()
        Me.tvwDomServers = New System.Windows.Forms.TreeView()
        Me.lblReportTip = New System.Windows.Forms.Label()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblText = New System.Windows.Forms.Label()
        Me.frCriteria = New System.Windows.Forms.Panel()
        Me.frCriteria1 = New System.Windows.Forms.GroupBox()
        Me.tvwCriteria1 = New System.Windows.Forms.TreeView()
        Me.frCriteria2 = New System.Windows.Forms.GroupBox()
        Me.optInput2 = New System.Windows.Forms.RadioButton()
        Me.optInput1 = New System.Windows.Forms.RadioButton()
        Me.txtInput = New System.Windows.Forms.TextBox()
        Me.cboInput = New System.Windows.Forms.ComboBox()
        Me.optInput0 = New System.Windows.Forms.RadioButton()
        Me.tvwCriteria2 = New System.Windows.Forms.TreeView()
        Me.lblInput = New System.Windows.Forms.Label()
        Me.frUserListServerSelection = New System.Windows.Forms.Panel()
        Me.tvwUserListServers = New System.Windows.Forms.TreeView()
        Me.tvwSelected = New System.Windows.Forms.TreeView()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblUserSelection = New System.Windows.Forms.Label()
        Me.frShareListServerSelection = New System.Windows.Forms.Panel()
        Me.tvwSharedFolderListServers = New System.Windows.Forms.TreeView()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblShareSelection = New System.Windows.Forms.Label()
        Me.frSelectAccounts = New System.Windows.Forms.Panel()
        Me.cmdRemoveAccntFromList = New System.Windows.Forms.Button()
        Me.cmdAddAccntToList = New System.Windows.Forms.Button()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.lvwAccountsList = New System.Windows.Forms.ListView()
        Me.Frame12 = New System.Windows.Forms.GroupBox()
        Me.cmdShowAccounts = New System.Windows.Forms.Button()
        Me.chkUser = New System.Windows.Forms.CheckBox()
        Me.chkLocalGroup = New System.Windows.Forms.CheckBox()
        Me.chkGlobalGroup = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblAction = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.frFolders.SuspendLayout()
        Me.frStatus.SuspendLayout()
        Me.frSettings.SuspendLayout()
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frInput.SuspendLayout()
        Me.frGroupsList.SuspendLayout()
        Me.Frame_2.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.frServer.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        Me.frCriteria.SuspendLayout()
        Me.frCriteria1.SuspendLayout()
        Me.frCriteria2.SuspendLayout()
        Me.frUserListServerSelection.SuspendLayout()
        Me.frShareListServerSelection.SuspendLayout()
        Me.frSelectAccounts.SuspendLayout()
        Me.Frame12.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(0, 458)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame11.Size = New System.Drawing.Size(569, 8)
        Me.Frame11.TabIndex = 43
        Me.Frame11.TabStop = False
        '
        'cmdRefresh
        '
        Me.cmdRefresh.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefresh.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefresh.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefresh.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefresh.Location = New System.Drawing.Point(134, 472)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefresh.Size = New System.Drawing.Size(77, 25)
        Me.cmdRefresh.TabIndex = 30
        Me.cmdRefresh.Text = "&Refresh Data"
        Me.cmdRefresh.UseVisualStyleBackColor = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(508, 472)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(59, 25)
        Me.cmdClose.TabIndex = 12
        Me.cmdClose.Text = "C&lose"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(374, 472)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(59, 25)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(437, 472)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(59, 25)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'Frame10
        '
        Me.Frame10.BackColor = System.Drawing.SystemColors.Control
        Me.Frame10.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame10.Location = New System.Drawing.Point(0, 32)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame10.Size = New System.Drawing.Size(569, 8)
        Me.Frame10.TabIndex = 9
        Me.Frame10.TabStop = False
        '
        'cmdPreview
        '
        Me.cmdPreview.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPreview.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPreview.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPreview.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPreview.Location = New System.Drawing.Point(70, 472)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPreview.Size = New System.Drawing.Size(59, 25)
        Me.cmdPreview.TabIndex = 5
        Me.cmdPreview.Text = "&Print"
        Me.cmdPreview.UseVisualStyleBackColor = False
        '
        'cmdExport
        '
        Me.cmdExport.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExport.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExport.Location = New System.Drawing.Point(8, 472)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExport.Size = New System.Drawing.Size(59, 25)
        Me.cmdExport.TabIndex = 4
        Me.cmdExport.Text = "&Export"
        Me.cmdExport.UseVisualStyleBackColor = False
        '
        'ImgListTvw
        '
        Me.ImgListTvw.ImageStream = CType(resources.GetObject("ImgListTvw.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListTvw.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImgListTvw.Images.SetKeyName(0, "SiteConnector")
        Me.ImgListTvw.Images.SetKeyName(1, "Permissions Reports")
        Me.ImgListTvw.Images.SetKeyName(2, "Domain Reports")
        Me.ImgListTvw.Images.SetKeyName(3, "Contact")
        Me.ImgListTvw.Images.SetKeyName(4, "Mailbox")
        Me.ImgListTvw.Images.SetKeyName(5, "MEGroup")
        Me.ImgListTvw.Images.SetKeyName(6, "Report")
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
        Me.ImgListTvw.Images.SetKeyName(23, "User Reports")
        Me.ImgListTvw.Images.SetKeyName(24, "Server")
        Me.ImgListTvw.Images.SetKeyName(25, "Resource Reports")
        Me.ImgListTvw.Images.SetKeyName(26, "Servers")
        Me.ImgListTvw.Images.SetKeyName(27, "Site")
        Me.ImgListTvw.Images.SetKeyName(28, "Configuration")
        '
        'frFolders
        '
        Me.frFolders.BackColor = System.Drawing.SystemColors.Control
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
        Me.frFolders.Location = New System.Drawing.Point(6, 72)
        Me.frFolders.Name = "frFolders"
        Me.frFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frFolders.Size = New System.Drawing.Size(560, 388)
        Me.frFolders.TabIndex = 73
        Me.frFolders.Text = "Domains/Servers: "
        '
        'cmdImportFolderUNCPathFromFile
        '
        Me.cmdImportFolderUNCPathFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdImportFolderUNCPathFromFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdImportFolderUNCPathFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdImportFolderUNCPathFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdImportFolderUNCPathFromFile.Location = New System.Drawing.Point(497, 56)
        Me.cmdImportFolderUNCPathFromFile.Name = "cmdImportFolderUNCPathFromFile"
        Me.cmdImportFolderUNCPathFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdImportFolderUNCPathFromFile.Size = New System.Drawing.Size(57, 25)
        Me.cmdImportFolderUNCPathFromFile.TabIndex = 38
        Me.cmdImportFolderUNCPathFromFile.Text = "&Import"
        Me.cmdImportFolderUNCPathFromFile.UseVisualStyleBackColor = False
        '
        'chkHideIdenticalPermissions
        '
        Me.chkHideIdenticalPermissions.AutoSize = True
        Me.chkHideIdenticalPermissions.BackColor = System.Drawing.SystemColors.Control
        Me.chkHideIdenticalPermissions.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHideIdenticalPermissions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideIdenticalPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(18, 342)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(370, 17)
        Me.chkHideIdenticalPermissions.TabIndex = 40
        Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
        Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
        '
        'chkSelectAllFolders
        '
        Me.chkSelectAllFolders.AutoSize = True
        Me.chkSelectAllFolders.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAllFolders.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAllFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAllFolders.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAllFolders.Location = New System.Drawing.Point(17, 314)
        Me.chkSelectAllFolders.Name = "chkSelectAllFolders"
        Me.chkSelectAllFolders.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAllFolders.Size = New System.Drawing.Size(69, 17)
        Me.chkSelectAllFolders.TabIndex = 39
        Me.chkSelectAllFolders.Text = "&Select All"
        Me.chkSelectAllFolders.UseVisualStyleBackColor = False
        '
        'cmdEditFolderSettings
        '
        Me.cmdEditFolderSettings.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderSettings.Location = New System.Drawing.Point(383, 314)
        Me.cmdEditFolderSettings.Name = "cmdEditFolderSettings"
        Me.cmdEditFolderSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderSettings.Size = New System.Drawing.Size(107, 26)
        Me.cmdEditFolderSettings.TabIndex = 41
        Me.cmdEditFolderSettings.Text = "&Edit Folder Options"
        Me.cmdEditFolderSettings.UseVisualStyleBackColor = False
        '
        'txtFolderPath
        '
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(144, 28)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(291, 21)
        Me.txtFolderPath.TabIndex = 35
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddFolder.Location = New System.Drawing.Point(437, 28)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFolder.Size = New System.Drawing.Size(53, 23)
        Me.cmdAddFolder.TabIndex = 36
        Me.cmdAddFolder.Text = "Ad&d"
        Me.cmdAddFolder.UseVisualStyleBackColor = False
        '
        'lvwFolders
        '
        Me.lvwFolders.BackColor = System.Drawing.SystemColors.Window
        Me.lvwFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwFolders.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwFolders.LabelEdit = True
        Me.lvwFolders.Location = New System.Drawing.Point(18, 56)
        Me.lvwFolders.Name = "lvwFolders"
        Me.lvwFolders.Size = New System.Drawing.Size(472, 255)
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
        Me.Label1.Location = New System.Drawing.Point(18, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(122, 13)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Share/Folder UNC Path:"
        '
        'frStatus
        '
        Me.frStatus.BackColor = System.Drawing.SystemColors.Control
        Me.frStatus.Controls.Add(Me.txtCurrentlyProcessedFolderName)
        Me.frStatus.Controls.Add(Me.txtStatus)
        Me.frStatus.Controls.Add(Me.lblStatus)
        Me.frStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.frStatus.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frStatus.Location = New System.Drawing.Point(8, 72)
        Me.frStatus.Name = "frStatus"
        Me.frStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frStatus.Size = New System.Drawing.Size(560, 388)
        Me.frStatus.TabIndex = 15
        Me.frStatus.Text = "Status"
        '
        'txtCurrentlyProcessedFolderName
        '
        Me.txtCurrentlyProcessedFolderName.AcceptsReturn = True
        Me.txtCurrentlyProcessedFolderName.BackColor = System.Drawing.SystemColors.Control
        Me.txtCurrentlyProcessedFolderName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCurrentlyProcessedFolderName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCurrentlyProcessedFolderName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentlyProcessedFolderName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCurrentlyProcessedFolderName.Location = New System.Drawing.Point(42, 330)
        Me.txtCurrentlyProcessedFolderName.MaxLength = 0
        Me.txtCurrentlyProcessedFolderName.Multiline = True
        Me.txtCurrentlyProcessedFolderName.Name = "txtCurrentlyProcessedFolderName"
        Me.txtCurrentlyProcessedFolderName.ReadOnly = True
        Me.txtCurrentlyProcessedFolderName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCurrentlyProcessedFolderName.Size = New System.Drawing.Size(477, 47)
        Me.txtCurrentlyProcessedFolderName.TabIndex = 89
        Me.txtCurrentlyProcessedFolderName.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'txtStatus
        '
        Me.txtStatus.AcceptsReturn = True
        Me.txtStatus.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatus.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStatus.Location = New System.Drawing.Point(42, 310)
        Me.txtStatus.MaxLength = 0
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStatus.Size = New System.Drawing.Size(477, 19)
        Me.txtStatus.TabIndex = 88
        Me.txtStatus.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus.Location = New System.Drawing.Point(14, 170)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStatus.Size = New System.Drawing.Size(253, 13)
        Me.lblStatus.TabIndex = 16
        Me.lblStatus.Text = "Click Finish to generate the selected report."
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frSettings
        '
        Me.frSettings.BackColor = System.Drawing.SystemColors.Control
        Me.frSettings.Controls.Add(Me.ResultGrid)
        Me.frSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.frSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frSettings.Location = New System.Drawing.Point(8, 74)
        Me.frSettings.Name = "frSettings"
        Me.frSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frSettings.Size = New System.Drawing.Size(560, 388)
        Me.frSettings.TabIndex = 6
        Me.frSettings.Text = "Report "
        '
        'ResultGrid
        '
        Me.ResultGrid.AllowUserToAddRows = False
        Me.ResultGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ResultGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ResultGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ResultTextColumn, Me.ValueColumn})
        Me.ResultGrid.Location = New System.Drawing.Point(0, 2)
        Me.ResultGrid.Name = "Grd1"
        Me.ResultGrid.ReadOnly = True
        Me.ResultGrid.RowHeadersVisible = False
        Me.ResultGrid.Size = New System.Drawing.Size(557, 381)
        Me.ResultGrid.TabIndex = 23
        '
        'ResultTextColumn
        '
        Me.ResultTextColumn.HeaderText = "Column1"
        Me.ResultTextColumn.Name = "Column1"
        Me.ResultTextColumn.ReadOnly = True
        '
        'ValueColumn
        '
        Me.ValueColumn.HeaderText = "Column2"
        Me.ValueColumn.Name = "Column2"
        Me.ValueColumn.ReadOnly = True
        '
        'frInput
        '
        Me.frInput.BackColor = System.Drawing.SystemColors.Control
        Me.frInput.Controls.Add(Me.txtTitle)
        Me.frInput.Controls.Add(Me.lblTitle)
        Me.frInput.Controls.Add(Me.tvwInput)
        Me.frInput.Cursor = System.Windows.Forms.Cursors.Default
        Me.frInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frInput.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frInput.Location = New System.Drawing.Point(10, 72)
        Me.frInput.Name = "frInput"
        Me.frInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frInput.Size = New System.Drawing.Size(560, 388)
        Me.frInput.TabIndex = 13
        Me.frInput.Text = "Select Report: "
        '
        'tvwInput
        '
        Me.tvwInput.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwInput.HideSelection = False
        Me.tvwInput.ImageIndex = 0
        Me.tvwInput.ImageList = Me.ImgListTvw
        Me.tvwInput.Indent = 25
        Me.tvwInput.ItemHeight = 20
        Me.tvwInput.Location = New System.Drawing.Point(0, 2)
        Me.tvwInput.Name = "tvwInput"
        Me.tvwInput.SelectedImageIndex = 0
        Me.tvwInput.Size = New System.Drawing.Size(557, 357)
        Me.tvwInput.TabIndex = 0
        '
        'txtTitle
        '
        Me.txtTitle.AcceptsReturn = True
        Me.txtTitle.BackColor = System.Drawing.SystemColors.Window
        Me.txtTitle.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTitle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTitle.Location = New System.Drawing.Point(32, 364)
        Me.txtTitle.MaxLength = 0
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTitle.Size = New System.Drawing.Size(525, 21)
        Me.txtTitle.TabIndex = 1
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Control
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(0, 368)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(49, 13)
        Me.lblTitle.TabIndex = 14
        Me.lblTitle.Text = "Title: "
        '
        'frGroupsList
        '
        Me.frGroupsList.BackColor = System.Drawing.SystemColors.Control
        Me.frGroupsList.Controls.Add(Me.cmdRemove)
        Me.frGroupsList.Controls.Add(Me.Frame_2)
        Me.frGroupsList.Controls.Add(Me.Frame3)
        Me.frGroupsList.Controls.Add(Me.cmdAdd)
        Me.frGroupsList.Controls.Add(Me.tvwAccounts)
        Me.frGroupsList.Cursor = System.Windows.Forms.Cursors.Default
        Me.frGroupsList.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frGroupsList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frGroupsList.Location = New System.Drawing.Point(8, 74)
        Me.frGroupsList.Name = "frGroupsList"
        Me.frGroupsList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frGroupsList.Size = New System.Drawing.Size(560, 388)
        Me.frGroupsList.TabIndex = 54
        '
        'cmdRemove
        '
        Me.cmdRemove.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemove.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemove.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemove.Location = New System.Drawing.Point(318, 362)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemove.Size = New System.Drawing.Size(67, 22)
        Me.cmdRemove.TabIndex = 70
        Me.cmdRemove.Text = "&Remove"
        Me.cmdRemove.UseVisualStyleBackColor = False
        '
        'Frame_2
        '
        Me.Frame_2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame_2.Controls.Add(Me.Frame2)
        Me.Frame_2.Controls.Add(Me.txtDomName)
        Me.Frame_2.Controls.Add(Me.optDom0)
        Me.Frame_2.Controls.Add(Me.optDom1)
        Me.Frame_2.Controls.Add(Me.lblName)
        Me.Frame_2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame_2.Location = New System.Drawing.Point(4, 14)
        Me.Frame_2.Name = "Frame_2"
        Me.Frame_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame_2.Size = New System.Drawing.Size(381, 61)
        Me.Frame_2.TabIndex = 57
        Me.Frame_2.TabStop = False
        Me.Frame_2.Text = "Specify Domain/Server Name"
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(130, 84)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(277, 13)
        Me.Frame2.TabIndex = 61
        '
        'txtDomName
        '
        Me.txtDomName.AcceptsReturn = True
        Me.txtDomName.BackColor = System.Drawing.SystemColors.Window
        Me.txtDomName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDomName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDomName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDomName.Location = New System.Drawing.Point(132, 34)
        Me.txtDomName.MaxLength = 0
        Me.txtDomName.Name = "txtDomName"
        Me.txtDomName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDomName.Size = New System.Drawing.Size(239, 21)
        Me.txtDomName.TabIndex = 60
        '
        'optDom0
        '
        Me.optDom0.AutoSize = True
        Me.optDom0.BackColor = System.Drawing.SystemColors.Control
        Me.optDom0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDom0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDom0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDom0.Location = New System.Drawing.Point(132, 16)
        Me.optDom0.Name = "optDom0"
        Me.optDom0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDom0.Size = New System.Drawing.Size(60, 17)
        Me.optDom0.TabIndex = 58
        Me.optDom0.TabStop = True
        Me.optDom0.Text = "Doma&in"
        Me.optDom0.UseVisualStyleBackColor = False
        '
        'optDom1
        '
        Me.optDom1.AutoSize = True
        Me.optDom1.BackColor = System.Drawing.SystemColors.Control
        Me.optDom1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDom1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDom1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDom1.Location = New System.Drawing.Point(234, 16)
        Me.optDom1.Name = "optDom1"
        Me.optDom1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDom1.Size = New System.Drawing.Size(57, 17)
        Me.optDom1.TabIndex = 59
        Me.optDom1.TabStop = True
        Me.optDom1.Text = "Ser&ver"
        Me.optDom1.UseVisualStyleBackColor = False
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.BackColor = System.Drawing.SystemColors.Control
        Me.lblName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblName.Location = New System.Drawing.Point(10, 34)
        Me.lblName.Name = "lblName"
        Me.lblName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblName.Size = New System.Drawing.Size(108, 13)
        Me.lblName.TabIndex = 63
        Me.lblName.Text = "Domain/Server Name"
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.txtAcctName)
        Me.Frame3.Controls.Add(Me.optAcctType2)
        Me.Frame3.Controls.Add(Me.optAcctType1)
        Me.Frame3.Controls.Add(Me.optAcctType0)
        Me.Frame3.Controls.Add(Me.Label4)
        Me.Frame3.Controls.Add(Me.Label2)
        Me.Frame3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(4, 78)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(381, 68)
        Me.Frame3.TabIndex = 62
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "Account Info."
        '
        'txtAcctName
        '
        Me.txtAcctName.AcceptsReturn = True
        Me.txtAcctName.BackColor = System.Drawing.SystemColors.Window
        Me.txtAcctName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtAcctName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAcctName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAcctName.Location = New System.Drawing.Point(134, 16)
        Me.txtAcctName.MaxLength = 0
        Me.txtAcctName.Name = "txtAcctName"
        Me.txtAcctName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtAcctName.Size = New System.Drawing.Size(237, 21)
        Me.txtAcctName.TabIndex = 64
        '
        'optAcctType2
        '
        Me.optAcctType2.BackColor = System.Drawing.SystemColors.Control
        Me.optAcctType2.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAcctType2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAcctType2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAcctType2.Location = New System.Drawing.Point(330, 44)
        Me.optAcctType2.Name = "optAcctType2"
        Me.optAcctType2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAcctType2.Size = New System.Drawing.Size(43, 18)
        Me.optAcctType2.TabIndex = 67
        Me.optAcctType2.TabStop = True
        Me.optAcctType2.Text = "&User"
        Me.optAcctType2.UseVisualStyleBackColor = False
        Me.optAcctType2.Visible = False
        '
        'optAcctType1
        '
        Me.optAcctType1.BackColor = System.Drawing.SystemColors.Control
        Me.optAcctType1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAcctType1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAcctType1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAcctType1.Location = New System.Drawing.Point(234, 44)
        Me.optAcctType1.Name = "optAcctType1"
        Me.optAcctType1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAcctType1.Size = New System.Drawing.Size(82, 17)
        Me.optAcctType1.TabIndex = 66
        Me.optAcctType1.TabStop = True
        Me.optAcctType1.Text = "Lo&cal Group"
        Me.optAcctType1.UseVisualStyleBackColor = False
        '
        'optAcctType0
        '
        Me.optAcctType0.BackColor = System.Drawing.SystemColors.Control
        Me.optAcctType0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAcctType0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAcctType0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAcctType0.Location = New System.Drawing.Point(132, 44)
        Me.optAcctType0.Name = "optAcctType0"
        Me.optAcctType0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAcctType0.Size = New System.Drawing.Size(97, 18)
        Me.optAcctType0.TabIndex = 65
        Me.optAcctType0.TabStop = True
        Me.optAcctType0.Text = "Gl&obal Group"
        Me.optAcctType0.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(73, 13)
        Me.Label4.TabIndex = 56
        Me.Label4.Text = "Account Type"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(8, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 55
        Me.Label2.Text = "Account Name"
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdd.Location = New System.Drawing.Point(318, 148)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdd.Size = New System.Drawing.Size(67, 22)
        Me.cmdAdd.TabIndex = 68
        Me.cmdAdd.Text = "&Add to list"
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'tvwAccounts
        '
        Me.tvwAccounts.CheckBoxes = True
        Me.tvwAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwAccounts.HideSelection = False
        Me.tvwAccounts.Indent = 20
        Me.tvwAccounts.ItemHeight = 20
        Me.tvwAccounts.Location = New System.Drawing.Point(4, 174)
        Me.tvwAccounts.Name = "tvwAccounts"
        Me.tvwAccounts.Size = New System.Drawing.Size(381, 183)
        Me.tvwAccounts.TabIndex = 69
        '
        'frServer
        '
        Me.frServer.BackColor = System.Drawing.SystemColors.Control
        Me.frServer.Controls.Add(Me.optDomServers0)
        Me.frServer.Controls.Add(Me.txtServerName)
        Me.frServer.Controls.Add(Me.optDomServers2)
        Me.frServer.Controls.Add(Me.optDomServers1)
        Me.frServer.Controls.Add(Me.tvwDomServers)
        Me.frServer.Controls.Add(Me.lblReportTip)
        Me.frServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.frServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frServer.Location = New System.Drawing.Point(8, 74)
        Me.frServer.Name = "frServer"
        Me.frServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frServer.Size = New System.Drawing.Size(560, 388)
        Me.frServer.TabIndex = 7
        Me.frServer.Text = "Domains/Servers: "
        '
        'optDomServers0
        '
        Me.optDomServers0.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers0.Location = New System.Drawing.Point(2, 50)
        Me.optDomServers0.Name = "optDomServers0"
        Me.optDomServers0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers0.Size = New System.Drawing.Size(105, 21)
        Me.optDomServers0.TabIndex = 20
        Me.optDomServers0.TabStop = True
        Me.optDomServers0.Text = "&All Domains"
        Me.optDomServers0.UseVisualStyleBackColor = False
        '
        'txtServerName
        '
        Me.txtServerName.AcceptsReturn = True
        Me.txtServerName.BackColor = System.Drawing.SystemColors.Window
        Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServerName.Location = New System.Drawing.Point(64, 354)
        Me.txtServerName.MaxLength = 0
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServerName.Size = New System.Drawing.Size(189, 21)
        Me.txtServerName.TabIndex = 19
        '
        'optDomServers2
        '
        Me.optDomServers2.AutoSize = True
        Me.optDomServers2.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers2.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers2.Location = New System.Drawing.Point(2, 354)
        Me.optDomServers2.Name = "optDomServers2"
        Me.optDomServers2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers2.Size = New System.Drawing.Size(64, 17)
        Me.optDomServers2.TabIndex = 18
        Me.optDomServers2.TabStop = True
        Me.optDomServers2.Text = "Serve&r: "
        Me.optDomServers2.UseVisualStyleBackColor = False
        '
        'optDomServers1
        '
        Me.optDomServers1.AutoSize = True
        Me.optDomServers1.BackColor = System.Drawing.SystemColors.Control
        Me.optDomServers1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDomServers1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDomServers1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDomServers1.Location = New System.Drawing.Point(2, 78)
        Me.optDomServers1.Name = "optDomServers1"
        Me.optDomServers1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDomServers1.Size = New System.Drawing.Size(130, 17)
        Me.optDomServers1.TabIndex = 17
        Me.optDomServers1.TabStop = True
        Me.optDomServers1.Text = "Servers in the Domain"
        Me.optDomServers1.UseVisualStyleBackColor = False
        '
        'tvwDomServers
        '
        Me.tvwDomServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwDomServers.Indent = 24
        Me.tvwDomServers.ItemHeight = 20
        Me.tvwDomServers.Location = New System.Drawing.Point(20, 98)
        Me.tvwDomServers.Name = "tvwDomServers"
        Me.tvwDomServers.Size = New System.Drawing.Size(233, 241)
        Me.tvwDomServers.TabIndex = 21
        '
        'lblReportTip
        '
        Me.lblReportTip.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportTip.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportTip.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportTip.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportTip.Location = New System.Drawing.Point(2, 2)
        Me.lblReportTip.Name = "lblReportTip"
        Me.lblReportTip.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportTip.Size = New System.Drawing.Size(556, 49)
        Me.lblReportTip.TabIndex = 22
        Me.lblReportTip.Text = resources.GetString("lblReportTip.Text")
        '
        'FraDescription
        '
        Me.FraDescription.BackColor = System.Drawing.SystemColors.Control
        Me.FraDescription.Controls.Add(Me.lblText)
        Me.FraDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraDescription.Location = New System.Drawing.Point(8, 74)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraDescription.Size = New System.Drawing.Size(560, 388)
        Me.FraDescription.TabIndex = 71
        Me.FraDescription.Visible = False
        '
        'lblText
        '
        Me.lblText.AutoSize = True
        Me.lblText.BackColor = System.Drawing.SystemColors.Control
        Me.lblText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblText.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblText.Location = New System.Drawing.Point(116, 14)
        Me.lblText.Name = "lblText"
        Me.lblText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblText.Size = New System.Drawing.Size(134, 16)
        Me.lblText.TabIndex = 72
        Me.lblText.Text = "[No data found]"
        Me.lblText.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frCriteria
        '
        Me.frCriteria.BackColor = System.Drawing.SystemColors.Control
        Me.frCriteria.Controls.Add(Me.frCriteria1)
        Me.frCriteria.Controls.Add(Me.frCriteria2)
        Me.frCriteria.Cursor = System.Windows.Forms.Cursors.Default
        Me.frCriteria.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frCriteria.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frCriteria.Location = New System.Drawing.Point(8, 72)
        Me.frCriteria.Name = "frCriteria"
        Me.frCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frCriteria.Size = New System.Drawing.Size(560, 388)
        Me.frCriteria.TabIndex = 8
        Me.frCriteria.Text = "Select the criteria"
        '
        'frCriteria1
        '
        Me.frCriteria1.BackColor = System.Drawing.SystemColors.Control
        Me.frCriteria1.Controls.Add(Me.tvwCriteria1)
        Me.frCriteria1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frCriteria1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frCriteria1.Location = New System.Drawing.Point(0, 0)
        Me.frCriteria1.Name = "frCriteria1"
        Me.frCriteria1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frCriteria1.Size = New System.Drawing.Size(281, 381)
        Me.frCriteria1.TabIndex = 52
        Me.frCriteria1.TabStop = False
        Me.frCriteria1.Text = "Frame2"
        '
        'tvwCriteria1
        '
        Me.tvwCriteria1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwCriteria1.CheckBoxes = True
        Me.tvwCriteria1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwCriteria1.Indent = 20
        Me.tvwCriteria1.ItemHeight = 20
        Me.tvwCriteria1.Location = New System.Drawing.Point(8, 16)
        Me.tvwCriteria1.Name = "tvwCriteria1"
        Me.tvwCriteria1.Size = New System.Drawing.Size(265, 357)
        Me.tvwCriteria1.TabIndex = 53
        '
        'frCriteria2
        '
        Me.frCriteria2.BackColor = System.Drawing.SystemColors.Control
        Me.frCriteria2.Controls.Add(Me.optInput2)
        Me.frCriteria2.Controls.Add(Me.optInput1)
        Me.frCriteria2.Controls.Add(Me.txtInput)
        Me.frCriteria2.Controls.Add(Me.cboInput)
        Me.frCriteria2.Controls.Add(Me.optInput0)
        Me.frCriteria2.Controls.Add(Me.tvwCriteria2)
        Me.frCriteria2.Controls.Add(Me.lblInput)
        Me.frCriteria2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frCriteria2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frCriteria2.Location = New System.Drawing.Point(294, 0)
        Me.frCriteria2.Name = "frCriteria2"
        Me.frCriteria2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frCriteria2.Size = New System.Drawing.Size(262, 381)
        Me.frCriteria2.TabIndex = 44
        Me.frCriteria2.TabStop = False
        Me.frCriteria2.Text = "Input Settings"
        '
        'optInput2
        '
        Me.optInput2.BackColor = System.Drawing.SystemColors.Control
        Me.optInput2.Cursor = System.Windows.Forms.Cursors.Default
        Me.optInput2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optInput2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optInput2.Location = New System.Drawing.Point(408, 72)
        Me.optInput2.Name = "optInput2"
        Me.optInput2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optInput2.Size = New System.Drawing.Size(97, 13)
        Me.optInput2.TabIndex = 49
        Me.optInput2.TabStop = True
        Me.optInput2.Text = "All"
        Me.optInput2.UseVisualStyleBackColor = False
        '
        'optInput1
        '
        Me.optInput1.BackColor = System.Drawing.SystemColors.Control
        Me.optInput1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optInput1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optInput1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optInput1.Location = New System.Drawing.Point(408, 48)
        Me.optInput1.Name = "optInput1"
        Me.optInput1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optInput1.Size = New System.Drawing.Size(97, 13)
        Me.optInput1.TabIndex = 48
        Me.optInput1.TabStop = True
        Me.optInput1.Text = "Disabled"
        Me.optInput1.UseVisualStyleBackColor = False
        '
        'txtInput
        '
        Me.txtInput.AcceptsReturn = True
        Me.txtInput.BackColor = System.Drawing.SystemColors.Window
        Me.txtInput.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInput.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtInput.Location = New System.Drawing.Point(408, 147)
        Me.txtInput.MaxLength = 0
        Me.txtInput.Name = "txtInput"
        Me.txtInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInput.Size = New System.Drawing.Size(121, 20)
        Me.txtInput.TabIndex = 47
        Me.txtInput.Text = "Text1"
        Me.txtInput.Visible = False
        '
        'cboInput
        '
        Me.cboInput.BackColor = System.Drawing.SystemColors.Window
        Me.cboInput.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboInput.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboInput.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboInput.Location = New System.Drawing.Point(405, 192)
        Me.cboInput.Name = "cboInput"
        Me.cboInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboInput.Size = New System.Drawing.Size(129, 22)
        Me.cboInput.TabIndex = 46
        Me.cboInput.Visible = False
        '
        'optInput0
        '
        Me.optInput0.BackColor = System.Drawing.SystemColors.Control
        Me.optInput0.Checked = True
        Me.optInput0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optInput0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optInput0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optInput0.Location = New System.Drawing.Point(408, 24)
        Me.optInput0.Name = "optInput0"
        Me.optInput0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optInput0.Size = New System.Drawing.Size(97, 13)
        Me.optInput0.TabIndex = 45
        Me.optInput0.TabStop = True
        Me.optInput0.Text = "Enabled"
        Me.optInput0.UseVisualStyleBackColor = False
        '
        'tvwCriteria2
        '
        Me.tvwCriteria2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvwCriteria2.CheckBoxes = True
        Me.tvwCriteria2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwCriteria2.Indent = 20
        Me.tvwCriteria2.ItemHeight = 20
        Me.tvwCriteria2.Location = New System.Drawing.Point(8, 16)
        Me.tvwCriteria2.Name = "tvwCriteria2"
        Me.tvwCriteria2.Size = New System.Drawing.Size(245, 355)
        Me.tvwCriteria2.TabIndex = 50
        '
        'lblInput
        '
        Me.lblInput.AutoSize = True
        Me.lblInput.BackColor = System.Drawing.SystemColors.Control
        Me.lblInput.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInput.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInput.Location = New System.Drawing.Point(344, 147)
        Me.lblInput.Name = "lblInput"
        Me.lblInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInput.Size = New System.Drawing.Size(58, 14)
        Me.lblInput.TabIndex = 51
        Me.lblInput.Text = "&Path         :"
        Me.lblInput.Visible = False
        '
        'frUserListServerSelection
        '
        Me.frUserListServerSelection.BackColor = System.Drawing.SystemColors.Control
        Me.frUserListServerSelection.Controls.Add(Me.tvwUserListServers)
        Me.frUserListServerSelection.Controls.Add(Me.tvwSelected)
        Me.frUserListServerSelection.Controls.Add(Me.Label7)
        Me.frUserListServerSelection.Controls.Add(Me.lblUserSelection)
        Me.frUserListServerSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.frUserListServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frUserListServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frUserListServerSelection.Location = New System.Drawing.Point(8, 72)
        Me.frUserListServerSelection.Name = "frUserListServerSelection"
        Me.frUserListServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frUserListServerSelection.Size = New System.Drawing.Size(560, 388)
        Me.frUserListServerSelection.TabIndex = 83
        Me.frUserListServerSelection.Text = "Domains/Servers: "
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.Indent = 24
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(20, 72)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(233, 281)
        Me.tvwUserListServers.TabIndex = 24
        '
        'tvwSelected
        '
        Me.tvwSelected.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSelected.Indent = 24
        Me.tvwSelected.ItemHeight = 20
        Me.tvwSelected.Location = New System.Drawing.Point(340, 154)
        Me.tvwSelected.Name = "tvwSelected"
        Me.tvwSelected.Size = New System.Drawing.Size(177, 75)
        Me.tvwSelected.TabIndex = 84
        Me.tvwSelected.Visible = False
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(4, 2)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(525, 49)
        Me.Label7.TabIndex = 86
        '
        'lblUserSelection
        '
        Me.lblUserSelection.AutoSize = True
        Me.lblUserSelection.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserSelection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserSelection.Location = New System.Drawing.Point(20, 50)
        Me.lblUserSelection.Name = "lblUserSelection"
        Me.lblUserSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserSelection.Size = New System.Drawing.Size(240, 13)
        Me.lblUserSelection.TabIndex = 85
        Me.lblUserSelection.Text = "Select a server to view all the available accounts"
        '
        'frShareListServerSelection
        '
        Me.frShareListServerSelection.BackColor = System.Drawing.SystemColors.Control
        Me.frShareListServerSelection.Controls.Add(Me.tvwSharedFolderListServers)
        Me.frShareListServerSelection.Controls.Add(Me.Label8)
        Me.frShareListServerSelection.Controls.Add(Me.lblShareSelection)
        Me.frShareListServerSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.frShareListServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frShareListServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frShareListServerSelection.Location = New System.Drawing.Point(6, 72)
        Me.frShareListServerSelection.Name = "frShareListServerSelection"
        Me.frShareListServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frShareListServerSelection.Size = New System.Drawing.Size(560, 388)
        Me.frShareListServerSelection.TabIndex = 80
        Me.frShareListServerSelection.Text = "Domains/Servers: "
        '
        'tvwSharedFolderListServers
        '
        Me.tvwSharedFolderListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSharedFolderListServers.Indent = 24
        Me.tvwSharedFolderListServers.Location = New System.Drawing.Point(20, 72)
        Me.tvwSharedFolderListServers.Name = "tvwSharedFolderListServers"
        Me.tvwSharedFolderListServers.Size = New System.Drawing.Size(233, 281)
        Me.tvwSharedFolderListServers.TabIndex = 25
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(2, 2)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(525, 49)
        Me.Label8.TabIndex = 82
        '
        'lblShareSelection
        '
        Me.lblShareSelection.AutoSize = True
        Me.lblShareSelection.BackColor = System.Drawing.SystemColors.Control
        Me.lblShareSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShareSelection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShareSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShareSelection.Location = New System.Drawing.Point(20, 50)
        Me.lblShareSelection.Name = "lblShareSelection"
        Me.lblShareSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShareSelection.Size = New System.Drawing.Size(284, 13)
        Me.lblShareSelection.TabIndex = 81
        Me.lblShareSelection.Text = "Select one or more server(s) to enumerate shared folders"
        '
        'frSelectAccounts
        '
        Me.frSelectAccounts.BackColor = System.Drawing.SystemColors.Control
        Me.frSelectAccounts.Controls.Add(Me.cmdRemoveAccntFromList)
        Me.frSelectAccounts.Controls.Add(Me.cmdAddAccntToList)
        Me.frSelectAccounts.Controls.Add(Me.lvwSelectedAccounts)
        Me.frSelectAccounts.Controls.Add(Me.lvwAccountsList)
        Me.frSelectAccounts.Controls.Add(Me.Frame12)
        Me.frSelectAccounts.Controls.Add(Me.Label3)
        Me.frSelectAccounts.Controls.Add(Me.Label5)
        Me.frSelectAccounts.Controls.Add(Me.Label6)
        Me.frSelectAccounts.Cursor = System.Windows.Forms.Cursors.Default
        Me.frSelectAccounts.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frSelectAccounts.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frSelectAccounts.Location = New System.Drawing.Point(6, 72)
        Me.frSelectAccounts.Name = "frSelectAccounts"
        Me.frSelectAccounts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frSelectAccounts.Size = New System.Drawing.Size(560, 388)
        Me.frSelectAccounts.TabIndex = 75
        Me.frSelectAccounts.Text = "Domains/Servers: "
        '
        'cmdRemoveAccntFromList
        '
        Me.cmdRemoveAccntFromList.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveAccntFromList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveAccntFromList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveAccntFromList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveAccntFromList.Location = New System.Drawing.Point(482, 358)
        Me.cmdRemoveAccntFromList.Name = "cmdRemoveAccntFromList"
        Me.cmdRemoveAccntFromList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveAccntFromList.Size = New System.Drawing.Size(60, 25)
        Me.cmdRemoveAccntFromList.TabIndex = 34
        Me.cmdRemoveAccntFromList.Text = "Re&move"
        Me.cmdRemoveAccntFromList.UseVisualStyleBackColor = False
        '
        'cmdAddAccntToList
        '
        Me.cmdAddAccntToList.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddAccntToList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddAccntToList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddAccntToList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddAccntToList.Location = New System.Drawing.Point(254, 226)
        Me.cmdAddAccntToList.Name = "cmdAddAccntToList"
        Me.cmdAddAccntToList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddAccntToList.Size = New System.Drawing.Size(43, 25)
        Me.cmdAddAccntToList.TabIndex = 32
        Me.cmdAddAccntToList.Text = "Ad&d ->"
        Me.cmdAddAccntToList.UseVisualStyleBackColor = False
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(300, 138)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(241, 219)
        Me.lvwSelectedAccounts.TabIndex = 33
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        '
        'lvwAccountsList
        '
        Me.lvwAccountsList.BackColor = System.Drawing.SystemColors.Window
        Me.lvwAccountsList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwAccountsList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwAccountsList.LabelEdit = True
        Me.lvwAccountsList.Location = New System.Drawing.Point(10, 138)
        Me.lvwAccountsList.Name = "lvwAccountsList"
        Me.lvwAccountsList.Size = New System.Drawing.Size(241, 219)
        Me.lvwAccountsList.TabIndex = 31
        Me.lvwAccountsList.UseCompatibleStateImageBehavior = False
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
        Me.Frame12.Location = New System.Drawing.Point(12, 54)
        Me.Frame12.Name = "Frame12"
        Me.Frame12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame12.Size = New System.Drawing.Size(533, 55)
        Me.Frame12.TabIndex = 76
        Me.Frame12.TabStop = False
        '
        'cmdShowAccounts
        '
        Me.cmdShowAccounts.BackColor = System.Drawing.SystemColors.Control
        Me.cmdShowAccounts.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdShowAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdShowAccounts.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdShowAccounts.Location = New System.Drawing.Point(398, 20)
        Me.cmdShowAccounts.Name = "cmdShowAccounts"
        Me.cmdShowAccounts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdShowAccounts.Size = New System.Drawing.Size(97, 24)
        Me.cmdShowAccounts.TabIndex = 29
        Me.cmdShowAccounts.Text = "Re&fresh Accounts"
        Me.cmdShowAccounts.UseVisualStyleBackColor = False
        '
        'chkUser
        '
        Me.chkUser.AutoSize = True
        Me.chkUser.BackColor = System.Drawing.SystemColors.Control
        Me.chkUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUser.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUser.Location = New System.Drawing.Point(95, 22)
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
        Me.chkLocalGroup.Location = New System.Drawing.Point(189, 23)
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
        Me.chkGlobalGroup.Location = New System.Drawing.Point(277, 25)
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
        Me.Label9.Location = New System.Drawing.Point(8, 22)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(81, 17)
        Me.Label9.TabIndex = 87
        Me.Label9.Text = "Account Type:"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(14, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(537, 27)
        Me.Label3.TabIndex = 77
        Me.Label3.Text = "To view only a desired set of accounts, select the account type using the checkbo" & _
            "xes given below, and then Click Refresh Accounts."
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(12, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(207, 15)
        Me.Label5.TabIndex = 79
        Me.Label5.Text = "Available Accounts"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(300, 120)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(207, 15)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "Selected Accounts"
        '
        'lblAction
        '
        Me.lblAction.AutoSize = True
        Me.lblAction.BackColor = System.Drawing.SystemColors.Control
        Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAction.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAction.Location = New System.Drawing.Point(138, 48)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(79, 13)
        Me.lblAction.TabIndex = 42
        Me.lblAction.Text = "Select &Report: "
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(8, 48)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(79, 13)
        Me.lblInfo.TabIndex = 11
        Me.lblInfo.Text = "Select &Report: "
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(2, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(60, 13)
        Me.lblDescription.TabIndex = 10
        Me.lblDescription.Text = "Description"
        '
        'frmARKBuiltinReport
        '
        Me.AcceptButton = Me.cmdCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(574, 508)
        Me.ControlBox = False
        Me.Controls.Add(Me.Frame11)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Frame10)
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.lblAction)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.frStatus)
        Me.Controls.Add(Me.frInput)
        Me.Controls.Add(Me.frSettings)
        Me.Controls.Add(Me.frGroupsList)
        Me.Controls.Add(Me.frServer)
        Me.Controls.Add(Me.FraDescription)
        Me.Controls.Add(Me.frCriteria)
        Me.Controls.Add(Me.frUserListServerSelection)
        Me.Controls.Add(Me.frShareListServerSelection)
        Me.Controls.Add(Me.frSelectAccounts)
        Me.Controls.Add(Me.frFolders)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmARKBuiltinReport"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Built-in Reports"
        Me.frFolders.ResumeLayout(False)
        Me.frFolders.PerformLayout()
        Me.frStatus.ResumeLayout(False)
        Me.frStatus.PerformLayout()
        Me.frSettings.ResumeLayout(False)
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frInput.ResumeLayout(False)
        Me.frInput.PerformLayout()
        Me.frGroupsList.ResumeLayout(False)
        Me.Frame_2.ResumeLayout(False)
        Me.Frame_2.PerformLayout()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.frServer.ResumeLayout(False)
        Me.frServer.PerformLayout()
        Me.FraDescription.ResumeLayout(False)
        Me.FraDescription.PerformLayout()
        Me.frCriteria.ResumeLayout(False)
        Me.frCriteria1.ResumeLayout(False)
        Me.frCriteria2.ResumeLayout(False)
        Me.frCriteria2.PerformLayout()
        Me.frUserListServerSelection.ResumeLayout(False)
        Me.frUserListServerSelection.PerformLayout()
        Me.frShareListServerSelection.ResumeLayout(False)
        Me.frShareListServerSelection.PerformLayout()
        Me.frSelectAccounts.ResumeLayout(False)
        Me.Frame12.ResumeLayout(False)
        Me.Frame12.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
