Namespace NTFSAUDITOR
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmViewBuiltinReports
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
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewBuiltinReports))
            Me.tvwReportCategories = New System.Windows.Forms.TreeView()
            Me.TreeContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.OpenMenuItem = New System.Windows.Forms.ToolStripMenuItem()
            Me.CloseMenuItem = New System.Windows.Forms.ToolStripMenuItem()
            Me.ImgListTvw = New System.Windows.Forms.ImageList(Me.components)
            Me.DividerGroup = New System.Windows.Forms.GroupBox()
            Me.picBanner = New System.Windows.Forms.PictureBox()
            Me.BannerPanel = New System.Windows.Forms.Panel()
            Me.lblBanner = New System.Windows.Forms.Label()
            Me.OpenButton = New System.Windows.Forms.Button()
            Me.CloseButton = New System.Windows.Forms.Button()
            Me.TreeContextMenu.SuspendLayout()
            CType(Me.picBanner, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.BannerPanel.SuspendLayout()
            Me.SuspendLayout()
            '
            'tvwReportCategories
            '
            Me.tvwReportCategories.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.tvwReportCategories.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.tvwReportCategories.ContextMenuStrip = Me.TreeContextMenu
            Me.tvwReportCategories.HideSelection = False
            Me.tvwReportCategories.ImageIndex = 0
            Me.tvwReportCategories.ImageList = Me.ImgListTvw
            Me.tvwReportCategories.Indent = 20
            Me.tvwReportCategories.ItemHeight = 20
            Me.tvwReportCategories.Location = New System.Drawing.Point(0, 50)
            Me.tvwReportCategories.Name = "tvwReportCategories"
            Me.tvwReportCategories.SelectedImageIndex = 0
            Me.tvwReportCategories.Size = New System.Drawing.Size(431, 443)
            Me.tvwReportCategories.TabIndex = 7
            '
            'TreeContextMenu
            '
            Me.TreeContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenMenuItem, Me.CloseMenuItem})
            Me.TreeContextMenu.Name = "CMenuForTreeview"
            Me.TreeContextMenu.Size = New System.Drawing.Size(112, 48)
            '
            'OpenMenuItem
            '
            Me.OpenMenuItem.Name = "mnuOpenWizard"
            Me.OpenMenuItem.Size = New System.Drawing.Size(152, 22)
            Me.OpenMenuItem.Text = "&Open"
            '
            'CloseMenuItem
            '
            Me.CloseMenuItem.Name = "mnuCloseWindow"
            Me.CloseMenuItem.Size = New System.Drawing.Size(111, 22)
            Me.CloseMenuItem.Text = "&Close"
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
            'DividerGroup
            '
            Me.DividerGroup.Dock = System.Windows.Forms.DockStyle.Top
            Me.DividerGroup.Location = New System.Drawing.Point(0, 43)
            Me.DividerGroup.Name = "GroupBox1"
            Me.DividerGroup.Size = New System.Drawing.Size(431, 7)
            Me.DividerGroup.TabIndex = 6
            Me.DividerGroup.TabStop = False
            '
            'picBanner
            '
            Me.picBanner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.picBanner.BackColor = System.Drawing.Color.White
            Me.picBanner.Image = CType(resources.GetObject("picBanner.Image"), System.Drawing.Image)
            Me.picBanner.Location = New System.Drawing.Point(379, 5)
            Me.picBanner.Name = "picBanner"
            Me.picBanner.Size = New System.Drawing.Size(32, 32)
            Me.picBanner.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.picBanner.TabIndex = 9
            Me.picBanner.TabStop = False
            '
            'BannerPanel
            '
            Me.BannerPanel.BackColor = System.Drawing.Color.White
            Me.BannerPanel.Controls.Add(Me.picBanner)
            Me.BannerPanel.Controls.Add(Me.lblBanner)
            Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
            Me.BannerPanel.Location = New System.Drawing.Point(0, 0)
            Me.BannerPanel.Name = "Panel1"
            Me.BannerPanel.Size = New System.Drawing.Size(431, 43)
            Me.BannerPanel.TabIndex = 5
            '
            'lblBanner
            '
            Me.lblBanner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.lblBanner.BackColor = System.Drawing.Color.White
            Me.lblBanner.Location = New System.Drawing.Point(3, 9)
            Me.lblBanner.Name = "lblBanner"
            Me.lblBanner.Size = New System.Drawing.Size(370, 35)
            Me.lblBanner.TabIndex = 1
            Me.lblBanner.Text = "To open the built-in wizard, double click or right click on an item and select '" & _
                "Open Wizard'."
            '
            'OpenButton
            '
            Me.OpenButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.OpenButton.Location = New System.Drawing.Point(237, 499)
            Me.OpenButton.Name = "cmdOpen"
            Me.OpenButton.Size = New System.Drawing.Size(94, 24)
            Me.OpenButton.TabIndex = 8
            Me.OpenButton.Text = "&Open"
            Me.OpenButton.UseVisualStyleBackColor = True
            '
            'CloseButton
            '
            Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CloseButton.Location = New System.Drawing.Point(337, 499)
            Me.CloseButton.Name = "cmdClose"
            Me.CloseButton.Size = New System.Drawing.Size(94, 24)
            Me.CloseButton.TabIndex = 9
            Me.CloseButton.Text = "&Close"
            Me.CloseButton.UseVisualStyleBackColor = True
            '
            'frmViewBuiltinReports
            '
            Me.AcceptButton = Me.OpenButton
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(431, 528)
            Me.Controls.Add(Me.tvwReportCategories)
            Me.Controls.Add(Me.CloseButton)
            Me.Controls.Add(Me.DividerGroup)
            Me.Controls.Add(Me.OpenButton)
            Me.Controls.Add(Me.BannerPanel)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.MaximizeBox = False
            Me.Name = "frmViewBuiltinReports"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.Text = "ViewBuiltinReports"
            Me.TreeContextMenu.ResumeLayout(False)
            CType(Me.picBanner, System.ComponentModel.ISupportInitialize).EndInit()
            Me.BannerPanel.ResumeLayout(False)
            Me.BannerPanel.PerformLayout()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents DividerGroup As System.Windows.Forms.GroupBox
        Public WithEvents picBanner As System.Windows.Forms.PictureBox
        Friend WithEvents BannerPanel As System.Windows.Forms.Panel
        Protected WithEvents lblBanner As System.Windows.Forms.Label
        Public WithEvents ImgListTvw As System.Windows.Forms.ImageList
        Public WithEvents tvwReportCategories As System.Windows.Forms.TreeView
        Friend WithEvents OpenButton As System.Windows.Forms.Button
        Friend WithEvents CloseButton As System.Windows.Forms.Button
        Friend WithEvents TreeContextMenu As System.Windows.Forms.ContextMenuStrip
        Friend WithEvents OpenMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents CloseMenuItem As System.Windows.Forms.ToolStripMenuItem
    End Class
End Namespace
