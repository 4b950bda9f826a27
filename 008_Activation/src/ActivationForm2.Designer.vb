<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class ActivationForm2
#Region "Windows Form Designer generated code"
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public _toolTip As System.Windows.Forms.ToolTip
	Public Shadows WithEvents CancelButton As System.Windows.Forms.Button
	Public WithEvents SecondTextBox As System.Windows.Forms.TextBox
	Public WithEvents ActivateInfoTextBox As System.Windows.Forms.TextBox
	Public WithEvents PurchaseButton As System.Windows.Forms.Button
	Public WithEvents FilePathTextBox As System.Windows.Forms.TextBox
	Public WithEvents OkButton As System.Windows.Forms.Button
	Public WithEvents BrowseButton As System.Windows.Forms.Button
	Public WithEvents PidTextBox As System.Windows.Forms.TextBox
	Public WithEvents FirstTextBox As System.Windows.Forms.TextBox
	Public WithEvents CursorIconPictureBox As System.Windows.Forms.PictureBox
	Public WithEvents PasswordLabel As System.Windows.Forms.Label
	Public WithEvents PidLabel As System.Windows.Forms.Label
	Public WithEvents RegisterDescLabel As System.Windows.Forms.Label
	Public WithEvents FilePathLabel As System.Windows.Forms.Label
	Public WithEvents LicenseTypeLabel As System.Windows.Forms.Label
	Public WithEvents ProductIdLabel As System.Windows.Forms.Label
	Public WithEvents SampleLicenseKeyLabel As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ActivationForm2))
		Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.CancelButton = New System.Windows.Forms.Button
		Me.SecondTextBox = New System.Windows.Forms.TextBox
		Me.ActivateInfoTextBox = New System.Windows.Forms.TextBox
		Me.PurchaseButton = New System.Windows.Forms.Button
		Me.FilePathTextBox = New System.Windows.Forms.TextBox
		Me.OkButton = New System.Windows.Forms.Button
		Me.BrowseButton = New System.Windows.Forms.Button
		Me.PidTextBox = New System.Windows.Forms.TextBox
		Me.FirstTextBox = New System.Windows.Forms.TextBox
		Me.CursorIconPictureBox = New System.Windows.Forms.PictureBox
		Me.PasswordLabel = New System.Windows.Forms.Label
		Me.PidLabel = New System.Windows.Forms.Label
		Me.RegisterDescLabel = New System.Windows.Forms.Label
		Me.FilePathLabel = New System.Windows.Forms.Label
		Me.LicenseTypeLabel = New System.Windows.Forms.Label
		Me.ProductIdLabel = New System.Windows.Forms.Label
		Me.SampleLicenseKeyLabel = New System.Windows.Forms.Label
		CType(Me.CursorIconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'CancelButton
		'
		Me.CancelButton.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CancelButton.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CancelButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CancelButton.Location = New System.Drawing.Point(347, 209)
		Me.CancelButton.Name = "cmdCancel"
		Me.CancelButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CancelButton.Size = New System.Drawing.Size(67, 24)
		Me.CancelButton.TabIndex = 4
		Me.CancelButton.Text = "&Cancel"
		Me.CancelButton.UseVisualStyleBackColor = False
		'
		'SecondTextBox
		'
		Me.SecondTextBox.AcceptsReturn = True
		Me.SecondTextBox.BackColor = System.Drawing.SystemColors.Window
		Me.SecondTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.SecondTextBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.SecondTextBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.SecondTextBox.Location = New System.Drawing.Point(131, 136)
		Me.SecondTextBox.MaxLength = 6
		Me.SecondTextBox.Name = "txtSecond"
		Me.SecondTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.SecondTextBox.Size = New System.Drawing.Size(99, 24)
		Me.SecondTextBox.TabIndex = 9
		Me.SecondTextBox.Visible = False
		'
		'ActivateInfoTextBox
		'
		Me.ActivateInfoTextBox.AcceptsReturn = True
		Me.ActivateInfoTextBox.BackColor = System.Drawing.SystemColors.ScrollBar
		Me.ActivateInfoTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.ActivateInfoTextBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ActivateInfoTextBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.ActivateInfoTextBox.Location = New System.Drawing.Point(123, 176)
		Me.ActivateInfoTextBox.MaxLength = 0
		Me.ActivateInfoTextBox.Multiline = True
		Me.ActivateInfoTextBox.Name = "txtActivateInfo"
		Me.ActivateInfoTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ActivateInfoTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.ActivateInfoTextBox.Size = New System.Drawing.Size(443, 19)
		Me.ActivateInfoTextBox.TabIndex = 8
		Me.ActivateInfoTextBox.TabStop = False
		Me.ActivateInfoTextBox.Visible = False
		'
		'PurchaseButton
		'
		Me.PurchaseButton.BackColor = System.Drawing.SystemColors.Control
		Me.PurchaseButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.PurchaseButton.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PurchaseButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.PurchaseButton.Location = New System.Drawing.Point(355, 200)
		Me.PurchaseButton.Name = "cmdPurchase"
		Me.PurchaseButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PurchaseButton.Size = New System.Drawing.Size(65, 24)
		Me.PurchaseButton.TabIndex = 7
		Me.PurchaseButton.Text = "Purchase"
		Me.PurchaseButton.UseVisualStyleBackColor = False
		Me.PurchaseButton.Visible = False
		'
		'FilePathTextBox
		'
		Me.FilePathTextBox.AcceptsReturn = True
		Me.FilePathTextBox.BackColor = System.Drawing.SystemColors.Window
		Me.FilePathTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.FilePathTextBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FilePathTextBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.FilePathTextBox.Location = New System.Drawing.Point(27, 94)
		Me.FilePathTextBox.MaxLength = 0
		Me.FilePathTextBox.Name = "txtFilePath"
		Me.FilePathTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FilePathTextBox.Size = New System.Drawing.Size(293, 21)
		Me.FilePathTextBox.TabIndex = 6
		Me.FilePathTextBox.Visible = False
		'
		'OkButton
		'
		Me.OkButton.BackColor = System.Drawing.SystemColors.Control
		Me.OkButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.OkButton.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OkButton.Location = New System.Drawing.Point(275, 209)
		Me.OkButton.Name = "cmdOk"
		Me.OkButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OkButton.Size = New System.Drawing.Size(67, 24)
		Me.OkButton.TabIndex = 5
		Me.OkButton.Text = "&Register"
		Me.OkButton.UseVisualStyleBackColor = False
		'
		'BrowseButton
		'
		Me.BrowseButton.BackColor = System.Drawing.SystemColors.Control
		Me.BrowseButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.BrowseButton.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BrowseButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BrowseButton.Location = New System.Drawing.Point(251, 88)
		Me.BrowseButton.Name = "cmdBrowseFilePath"
		Me.BrowseButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BrowseButton.Size = New System.Drawing.Size(67, 25)
		Me.BrowseButton.TabIndex = 3
		Me.BrowseButton.Text = "&Browse..."
		Me.BrowseButton.UseVisualStyleBackColor = False
		Me.BrowseButton.Visible = False
		'
		'PidTextBox
		'
		Me.PidTextBox.AcceptsReturn = True
		Me.PidTextBox.BackColor = System.Drawing.SystemColors.Control
		Me.PidTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.PidTextBox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PidTextBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.PidTextBox.Location = New System.Drawing.Point(75, 184)
		Me.PidTextBox.MaxLength = 0
		Me.PidTextBox.Name = "txtPID"
		Me.PidTextBox.ReadOnly = True
		Me.PidTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PidTextBox.Size = New System.Drawing.Size(97, 19)
		Me.PidTextBox.TabIndex = 2
		Me.PidTextBox.Visible = False
		'
		'FirstTextBox
		'
		Me.FirstTextBox.AcceptsReturn = True
		Me.FirstTextBox.BackColor = System.Drawing.SystemColors.Window
		Me.FirstTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.FirstTextBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FirstTextBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.FirstTextBox.Location = New System.Drawing.Point(67, 56)
		Me.FirstTextBox.MaxLength = 0
		Me.FirstTextBox.Multiline = True
		Me.FirstTextBox.Name = "txtFirst"
		Me.FirstTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FirstTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.FirstTextBox.Size = New System.Drawing.Size(349, 145)
		Me.FirstTextBox.TabIndex = 1
		'
		'CursorIconPictureBox
		'
		Me.CursorIconPictureBox.BackColor = System.Drawing.SystemColors.Control
		Me.CursorIconPictureBox.Cursor = System.Windows.Forms.Cursors.Default
		Me.CursorIconPictureBox.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CursorIconPictureBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CursorIconPictureBox.Image = CType(resources.GetObject("pbCursorIcon.Image"), System.Drawing.Image)
		Me.CursorIconPictureBox.Location = New System.Drawing.Point(3, 144)
		Me.CursorIconPictureBox.Name = "pbCursorIcon"
		Me.CursorIconPictureBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CursorIconPictureBox.Size = New System.Drawing.Size(27, 33)
		Me.CursorIconPictureBox.TabIndex = 0
		Me.CursorIconPictureBox.Visible = False
		'
		'PasswordLabel
		'
		Me.PasswordLabel.AutoSize = True
		Me.PasswordLabel.BackColor = System.Drawing.Color.Transparent
		Me.PasswordLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.PasswordLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PasswordLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.PasswordLabel.Location = New System.Drawing.Point(3, 56)
		Me.PasswordLabel.Name = "lblPassword"
		Me.PasswordLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PasswordLabel.Size = New System.Drawing.Size(73, 14)
		Me.PasswordLabel.TabIndex = 16
		Me.PasswordLabel.Text = "License Key: "
		Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'PidLabel
		'
		Me.PidLabel.AutoSize = True
		Me.PidLabel.BackColor = System.Drawing.Color.Transparent
		Me.PidLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.PidLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PidLabel.ForeColor = System.Drawing.SystemColors.WindowText
		Me.PidLabel.Location = New System.Drawing.Point(67, 256)
		Me.PidLabel.Name = "lblPID"
		Me.PidLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PidLabel.Size = New System.Drawing.Size(0, 14)
		Me.PidLabel.TabIndex = 15
		'
		'RegisterDescLabel
		'
		Me.RegisterDescLabel.BackColor = System.Drawing.Color.Transparent
		Me.RegisterDescLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.RegisterDescLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.RegisterDescLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.RegisterDescLabel.Location = New System.Drawing.Point(3, 19)
		Me.RegisterDescLabel.Name = "lblRegisterDesc"
		Me.RegisterDescLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.RegisterDescLabel.Size = New System.Drawing.Size(545, 17)
		Me.RegisterDescLabel.TabIndex = 14
		Me.RegisterDescLabel.Text = "To register the software, enter or browse a valid path that contains the license " & _
			"file."
		'
		'FilePathLabel
		'
		Me.FilePathLabel.BackColor = System.Drawing.Color.Transparent
		Me.FilePathLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.FilePathLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FilePathLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FilePathLabel.Location = New System.Drawing.Point(-56, 96)
		Me.FilePathLabel.Name = "lblFilePath"
		Me.FilePathLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FilePathLabel.Size = New System.Drawing.Size(81, 17)
		Me.FilePathLabel.TabIndex = 13
		Me.FilePathLabel.Text = "License file path: "
		Me.FilePathLabel.Visible = False
		'
		'LicenseTypeLabel
		'
		Me.LicenseTypeLabel.BackColor = System.Drawing.Color.Transparent
		Me.LicenseTypeLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.LicenseTypeLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LicenseTypeLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LicenseTypeLabel.Location = New System.Drawing.Point(3, 0)
		Me.LicenseTypeLabel.Name = "lblLicenseType"
		Me.LicenseTypeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LicenseTypeLabel.Size = New System.Drawing.Size(441, 17)
		Me.LicenseTypeLabel.TabIndex = 12
		Me.LicenseTypeLabel.Text = "License Type: "
		'
		'ProductIdLabel
		'
		Me.ProductIdLabel.AutoSize = True
		Me.ProductIdLabel.BackColor = System.Drawing.Color.Transparent
		Me.ProductIdLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.ProductIdLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ProductIdLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ProductIdLabel.Location = New System.Drawing.Point(-5, 184)
		Me.ProductIdLabel.Name = "lblProductID"
		Me.ProductIdLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ProductIdLabel.Size = New System.Drawing.Size(70, 14)
		Me.ProductIdLabel.TabIndex = 11
		Me.ProductIdLabel.Text = "Activation ID:"
		Me.ProductIdLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.ProductIdLabel.Visible = False
		'
		'SampleLicenseKeyLabel
		'
		Me.SampleLicenseKeyLabel.AutoSize = True
		Me.SampleLicenseKeyLabel.BackColor = System.Drawing.Color.Transparent
		Me.SampleLicenseKeyLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.SampleLicenseKeyLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.SampleLicenseKeyLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
		Me.SampleLicenseKeyLabel.Location = New System.Drawing.Point(3, 35)
		Me.SampleLicenseKeyLabel.Name = "lblSampleLicenseKey"
		Me.SampleLicenseKeyLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.SampleLicenseKeyLabel.Size = New System.Drawing.Size(277, 14)
		Me.SampleLicenseKeyLabel.TabIndex = 10
		Me.SampleLicenseKeyLabel.Text = "Click here to see how to copy and paste the license key"
		Me.SampleLicenseKeyLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'frmPassword
		'
		Me.AcceptButton = Me.OkButton
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		MyBase.CancelButton = Me.CancelButton
		Me.ClientSize = New System.Drawing.Size(428, 243)
		Me.ControlBox = False
		Me.Controls.Add(Me.CancelButton)
		Me.Controls.Add(Me.SecondTextBox)
		Me.Controls.Add(Me.ActivateInfoTextBox)
		Me.Controls.Add(Me.PurchaseButton)
		Me.Controls.Add(Me.FilePathTextBox)
		Me.Controls.Add(Me.OkButton)
		Me.Controls.Add(Me.BrowseButton)
		Me.Controls.Add(Me.PidTextBox)
		Me.Controls.Add(Me.FirstTextBox)
		Me.Controls.Add(Me.CursorIconPictureBox)
		Me.Controls.Add(Me.PasswordLabel)
		Me.Controls.Add(Me.PidLabel)
		Me.Controls.Add(Me.RegisterDescLabel)
		Me.Controls.Add(Me.FilePathLabel)
		Me.Controls.Add(Me.LicenseTypeLabel)
		Me.Controls.Add(Me.ProductIdLabel)
		Me.Controls.Add(Me.SampleLicenseKeyLabel)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmPassword"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Activate Full Version"
		CType(Me.CursorIconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region
End Class
