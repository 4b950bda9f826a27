Imports Pelvera.Office.Application.UI

Namespace NTFSAuditorDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerSelection
    Inherits FormView

    'UserControl overrides dispose to clean up the component list.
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
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("RD45")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("PATHFINDER", New System.Windows.Forms.TreeNode() {TreeNode1})
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("RD60")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("RD81")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("RD83")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("VOYAGER", New System.Windows.Forms.TreeNode() {TreeNode3, TreeNode4, TreeNode5})
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DC1")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DC2")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("LABWKS2")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("LABWKS21")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("LABWKS19")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("LABWKS4")
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("LABWKS7")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("LABDOMAIN", New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13})
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ServerSelection))
        Me.optServers = New System.Windows.Forms.RadioButton
        Me.optSelectProfile = New System.Windows.Forms.RadioButton
        Me.tvwEnterprise = New System.Windows.Forms.TreeView
        Me.cboScanprofiles = New System.Windows.Forms.ComboBox
        Me.cmdNewProfile = New System.Windows.Forms.Button
        Me.cmdEditProfile = New System.Windows.Forms.Button
        Me.tvwHiddenSource = New System.Windows.Forms.TreeView
        Me.info = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblProfileName = New System.Windows.Forms.Label
        Me.cmdNewContext = New System.Windows.Forms.Button
        Me.tspAdd = New System.Windows.Forms.Button
        Me.cmdInfo = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'optServers
        '
        Me.optServers.AutoSize = True
        Me.optServers.Checked = True
        Me.optServers.Location = New System.Drawing.Point(13, 3)
        Me.optServers.Name = "optServers"
        Me.optServers.Size = New System.Drawing.Size(93, 17)
        Me.optServers.TabIndex = 0
        Me.optServers.TabStop = True
        Me.optServers.Text = "Select servers"
        Me.optServers.UseVisualStyleBackColor = True
        '
        'optSelectProfile
        '
        Me.optSelectProfile.AutoSize = True
        Me.optSelectProfile.Location = New System.Drawing.Point(13, 291)
        Me.optSelectProfile.Name = "optSelectProfile"
        Me.optSelectProfile.Size = New System.Drawing.Size(185, 17)
        Me.optSelectProfile.TabIndex = 1
        Me.optSelectProfile.TabStop = True
        Me.optSelectProfile.Text = "Select a Scan Profile (Computers)"
        Me.optSelectProfile.UseVisualStyleBackColor = True
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.CheckBoxes = True
        Me.tvwEnterprise.Location = New System.Drawing.Point(27, 46)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        TreeNode1.Name = "Node1"
        TreeNode1.Text = "RD45"
        TreeNode2.Name = "Node0"
        TreeNode2.Text = "PATHFINDER"
        TreeNode3.Name = "Node3"
        TreeNode3.Text = "RD60"
        TreeNode4.Name = "Node4"
        TreeNode4.Text = "RD81"
        TreeNode5.Name = "Node5"
        TreeNode5.Text = "RD83"
        TreeNode6.Name = "Node2"
        TreeNode6.Text = "VOYAGER"
        TreeNode7.Name = "Node7"
        TreeNode7.Text = "DC1"
        TreeNode8.Name = "Node8"
        TreeNode8.Text = "DC2"
        TreeNode9.Name = "Node9"
        TreeNode9.Text = "LABWKS2"
        TreeNode10.Name = "Node12"
        TreeNode10.Text = "LABWKS21"
        TreeNode11.Name = "Node13"
        TreeNode11.Text = "LABWKS19"
        TreeNode12.Name = "Node14"
        TreeNode12.Text = "LABWKS4"
        TreeNode13.Name = "Node15"
        TreeNode13.Text = "LABWKS7"
        TreeNode14.Name = "Node6"
        TreeNode14.Text = "LABDOMAIN"
        Me.tvwEnterprise.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode2, TreeNode6, TreeNode14})
        Me.tvwEnterprise.Size = New System.Drawing.Size(327, 239)
        Me.tvwEnterprise.TabIndex = 2
        '
        'cboScanprofiles
        '
        Me.cboScanprofiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScanprofiles.FormattingEnabled = True
        Me.cboScanprofiles.Items.AddRange(New Object() {"TEST1", "TEST2", "TEST3", "TEST4"})
        Me.cboScanprofiles.Location = New System.Drawing.Point(112, 312)
        Me.cboScanprofiles.Name = "cboScanprofiles"
        Me.cboScanprofiles.Size = New System.Drawing.Size(242, 21)
        Me.cboScanprofiles.TabIndex = 3
        '
        'cmdNewProfile
        '
        Me.cmdNewProfile.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
        Me.cmdNewProfile.Location = New System.Drawing.Point(489, 291)
        Me.cmdNewProfile.Name = "cmdNewProfile"
        Me.cmdNewProfile.Size = New System.Drawing.Size(35, 23)
        Me.cmdNewProfile.TabIndex = 4
        Me.info.SetToolTip(Me.cmdNewProfile, "New Profile")
        Me.cmdNewProfile.UseVisualStyleBackColor = True
        Me.cmdNewProfile.Visible = False
        '
        'cmdEditProfile
        '
        Me.cmdEditProfile.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
        Me.cmdEditProfile.Location = New System.Drawing.Point(530, 291)
        Me.cmdEditProfile.Name = "cmdEditProfile"
        Me.cmdEditProfile.Size = New System.Drawing.Size(31, 23)
        Me.cmdEditProfile.TabIndex = 5
        Me.info.SetToolTip(Me.cmdEditProfile, "Edit Profile")
        Me.cmdEditProfile.UseVisualStyleBackColor = True
        Me.cmdEditProfile.Visible = False
        '
        'tvwHiddenSource
        '
        Me.tvwHiddenSource.Location = New System.Drawing.Point(437, 81)
        Me.tvwHiddenSource.Name = "tvwHiddenSource"
        Me.tvwHiddenSource.Size = New System.Drawing.Size(10, 10)
        Me.tvwHiddenSource.TabIndex = 6
        Me.tvwHiddenSource.Visible = False
        '
        'lblProfileName
        '
        Me.lblProfileName.AutoSize = True
        Me.lblProfileName.Location = New System.Drawing.Point(35, 315)
        Me.lblProfileName.Name = "lblProfileName"
        Me.lblProfileName.Size = New System.Drawing.Size(71, 13)
        Me.lblProfileName.TabIndex = 7
        Me.lblProfileName.Text = "Profile Name:"
        Me.lblProfileName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdNewContext
        '
        Me.cmdNewContext.Image = CType(resources.GetObject("cmdNewContext.Image"), System.Drawing.Image)
        Me.cmdNewContext.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdNewContext.Location = New System.Drawing.Point(437, 39)
        Me.cmdNewContext.Name = "cmdNewContext"
        Me.cmdNewContext.Size = New System.Drawing.Size(10, 10)
        Me.cmdNewContext.TabIndex = 8
        Me.cmdNewContext.Text = "Add Domains"
        Me.cmdNewContext.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdNewContext.UseVisualStyleBackColor = True
        Me.cmdNewContext.Visible = False
        '
        'tspAdd
        '
        Me.tspAdd.Image = CType(resources.GetObject("tspAdd.Image"), System.Drawing.Image)
        Me.tspAdd.Location = New System.Drawing.Point(260, 17)
        Me.tspAdd.Name = "tspAdd"
        Me.tspAdd.Size = New System.Drawing.Size(94, 23)
        Me.tspAdd.TabIndex = 9
        Me.tspAdd.Text = "Add Domains"
        Me.tspAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.tspAdd.UseVisualStyleBackColor = True
        '
        'cmdInfo
        '
        Me.cmdInfo.BackColor = System.Drawing.Color.Transparent
        Me.cmdInfo.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.cmdInfo.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdInfo.Location = New System.Drawing.Point(360, 312)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(27, 23)
        Me.cmdInfo.TabIndex = 107
        Me.cmdInfo.UseVisualStyleBackColor = False
        '
        'ServerSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.tspAdd)
        Me.Controls.Add(Me.cmdNewContext)
        Me.Controls.Add(Me.lblProfileName)
        Me.Controls.Add(Me.tvwHiddenSource)
        Me.Controls.Add(Me.cmdEditProfile)
        Me.Controls.Add(Me.cmdNewProfile)
        Me.Controls.Add(Me.cboScanprofiles)
        Me.Controls.Add(Me.tvwEnterprise)
        Me.Controls.Add(Me.optSelectProfile)
        Me.Controls.Add(Me.optServers)
        Me.Description = "Select servers or a Scan Profile (Computers) to retrieve available users and grou" & _
            "ps."
        Me.Name = "ServerSelection"
        Me.Size = New System.Drawing.Size(621, 356)
        Me.Title = "Select servers to view Users and Groups"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents optServers As System.Windows.Forms.RadioButton
    Friend WithEvents optSelectProfile As System.Windows.Forms.RadioButton
    Friend WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Friend WithEvents cmdNewProfile As System.Windows.Forms.Button
    Friend WithEvents cmdEditProfile As System.Windows.Forms.Button
    Friend WithEvents tvwHiddenSource As System.Windows.Forms.TreeView
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Public WithEvents cboScanprofiles As System.Windows.Forms.ComboBox
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    Friend WithEvents cmdNewContext As System.Windows.Forms.Button
    Friend WithEvents tspAdd As System.Windows.Forms.Button
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
End Class
End Namespace
