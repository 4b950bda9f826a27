Namespace NTFSAuditorDomainScanner
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmUserProfileNew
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserProfileNew))
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtProfileName = New System.Windows.Forms.TextBox
        Me.lblProfileName = New System.Windows.Forms.Label
        Me.lblSelectedAccounts = New System.Windows.Forms.Label
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView
        Me.cmdRemoveAccntFromList = New System.Windows.Forms.Button
        Me.grpAddAccounts = New System.Windows.Forms.GroupBox
        Me.cmdInfo = New System.Windows.Forms.Button
        Me.cmdAddAccount = New System.Windows.Forms.Button
        Me.txtSpecifyAccountName = New System.Windows.Forms.TextBox
        Me.lblAccountName = New System.Windows.Forms.Label
        Me.pnlBanner = New System.Windows.Forms.Panel
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblStep = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpAddAccounts.SuspendLayout()
        Me.pnlBanner.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Location = New System.Drawing.Point(175, 153)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(153, 23)
        Me.cmdBrowse.TabIndex = 22
        Me.cmdBrowse.Text = "Browse and Select"
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 159)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(149, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Accounts from domain\server:"
        '
        'txtProfileName
        '
        Me.txtProfileName.Location = New System.Drawing.Point(95, 64)
        Me.txtProfileName.Name = "txtProfileName"
        Me.txtProfileName.Size = New System.Drawing.Size(252, 20)
        Me.txtProfileName.TabIndex = 20
        '
        'lblProfileName
        '
        Me.lblProfileName.AutoSize = True
        Me.lblProfileName.Location = New System.Drawing.Point(12, 67)
        Me.lblProfileName.Name = "lblProfileName"
        Me.lblProfileName.Size = New System.Drawing.Size(70, 13)
        Me.lblProfileName.TabIndex = 19
        Me.lblProfileName.Text = "Profile Name:"
        '
        'lblSelectedAccounts
        '
        Me.lblSelectedAccounts.AutoSize = True
        Me.lblSelectedAccounts.Location = New System.Drawing.Point(12, 182)
        Me.lblSelectedAccounts.Name = "lblSelectedAccounts"
        Me.lblSelectedAccounts.Size = New System.Drawing.Size(100, 13)
        Me.lblSelectedAccounts.TabIndex = 18
        Me.lblSelectedAccounts.Text = "Selected Accounts:"
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(15, 198)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(424, 186)
        Me.lvwSelectedAccounts.TabIndex = 17
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        '
        'cmdRemoveAccntFromList
        '
        Me.cmdRemoveAccntFromList.Location = New System.Drawing.Point(453, 200)
        Me.cmdRemoveAccntFromList.Name = "cmdRemoveAccntFromList"
        Me.cmdRemoveAccntFromList.Size = New System.Drawing.Size(69, 23)
        Me.cmdRemoveAccntFromList.TabIndex = 16
        Me.cmdRemoveAccntFromList.Text = "R&emove"
        Me.cmdRemoveAccntFromList.UseVisualStyleBackColor = True
        '
        'grpAddAccounts
        '
        Me.grpAddAccounts.Controls.Add(Me.cmdInfo)
        Me.grpAddAccounts.Controls.Add(Me.cmdAddAccount)
        Me.grpAddAccounts.Controls.Add(Me.txtSpecifyAccountName)
        Me.grpAddAccounts.Controls.Add(Me.lblAccountName)
        Me.grpAddAccounts.Location = New System.Drawing.Point(6, 90)
        Me.grpAddAccounts.Name = "grpAddAccounts"
        Me.grpAddAccounts.Size = New System.Drawing.Size(433, 57)
        Me.grpAddAccounts.TabIndex = 15
        Me.grpAddAccounts.TabStop = False
        Me.grpAddAccounts.Text = "Add Accounts"
        '
        'cmdInfo
        '
        Me.cmdInfo.BackColor = System.Drawing.Color.Transparent
        Me.cmdInfo.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.cmdInfo.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdInfo.Location = New System.Drawing.Point(400, 22)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(27, 23)
        Me.cmdInfo.TabIndex = 3
        Me.cmdInfo.UseVisualStyleBackColor = False
        '
        'cmdAddAccount
        '
        Me.cmdAddAccount.Image = CType(resources.GetObject("cmdAddAccount.Image"), System.Drawing.Image)
        Me.cmdAddAccount.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdAddAccount.Location = New System.Drawing.Point(341, 22)
        Me.cmdAddAccount.Name = "cmdAddAccount"
        Me.cmdAddAccount.Size = New System.Drawing.Size(53, 23)
        Me.cmdAddAccount.TabIndex = 2
        Me.cmdAddAccount.Text = "Add"
        Me.cmdAddAccount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAddAccount.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdAddAccount.UseVisualStyleBackColor = True
        '
        'txtSpecifyAccountName
        '
        Me.txtSpecifyAccountName.Location = New System.Drawing.Point(83, 24)
        Me.txtSpecifyAccountName.Name = "txtSpecifyAccountName"
        Me.txtSpecifyAccountName.Size = New System.Drawing.Size(252, 20)
        Me.txtSpecifyAccountName.TabIndex = 1
        '
        'lblAccountName
        '
        Me.lblAccountName.AutoSize = True
        Me.lblAccountName.Location = New System.Drawing.Point(6, 28)
        Me.lblAccountName.Name = "lblAccountName"
        Me.lblAccountName.Size = New System.Drawing.Size(81, 13)
        Me.lblAccountName.TabIndex = 0
        Me.lblAccountName.Text = "Account Name:"
        '
        'pnlBanner
        '
        Me.pnlBanner.BackColor = System.Drawing.Color.White
        Me.pnlBanner.Controls.Add(Me.lblDescription)
        Me.pnlBanner.Controls.Add(Me.lblStep)
        Me.pnlBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBanner.Location = New System.Drawing.Point(0, 0)
        Me.pnlBanner.Name = "pnlBanner"
        Me.pnlBanner.Size = New System.Drawing.Size(525, 50)
        Me.pnlBanner.TabIndex = 23
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(12, 11)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(523, 24)
        Me.lblDescription.TabIndex = 1
        Me.lblDescription.Text = "Select the user and/or group accounts for which you would like to view the permiss" & _
            "ions on files/folders."""
        '
        'lblStep
        '
        Me.lblStep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep.Location = New System.Drawing.Point(3, 6)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(475, 23)
        Me.lblStep.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(0, 54)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(539, 3)
        Me.GroupBox1.TabIndex = 24
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(0, 390)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(539, 3)
        Me.GroupBox2.TabIndex = 25
        Me.GroupBox2.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(358, 399)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 26
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(446, 399)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(77, 23)
        Me.Button2.TabIndex = 27
        Me.Button2.Text = "&Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'frmUserProfileNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(525, 424)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.pnlBanner)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtProfileName)
        Me.Controls.Add(Me.lblProfileName)
        Me.Controls.Add(Me.lblSelectedAccounts)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.cmdRemoveAccntFromList)
        Me.Controls.Add(Me.grpAddAccounts)
        Me.Name = "frmUserProfileNew"
        Me.Text = "Select User/Group Account(s)"
        Me.grpAddAccounts.ResumeLayout(False)
        Me.grpAddAccounts.PerformLayout()
        Me.pnlBanner.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtProfileName As System.Windows.Forms.TextBox
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    Friend WithEvents lblSelectedAccounts As System.Windows.Forms.Label
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Friend WithEvents cmdRemoveAccntFromList As System.Windows.Forms.Button
    Friend WithEvents grpAddAccounts As System.Windows.Forms.GroupBox
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents cmdAddAccount As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents lblAccountName As System.Windows.Forms.Label
    Friend WithEvents pnlBanner As System.Windows.Forms.Panel
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
End Namespace
