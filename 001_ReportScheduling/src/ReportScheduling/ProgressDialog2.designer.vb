Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ProgressDialog2
#Region "Windows Form Designer generated code "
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents txtCurrentProcessDescription As System.Windows.Forms.RichTextBox
	Public WithEvents txtOverallProcessDescription As System.Windows.Forms.RichTextBox
	Public WithEvents txtHidden As System.Windows.Forms.TextBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents lblCurrentProcessDescription As System.Windows.Forms.Label
	Public WithEvents lblOverallProcessDescription As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ProgressDialog2))
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.txtCurrentProcessDescription = New System.Windows.Forms.RichTextBox
		Me.txtOverallProcessDescription = New System.Windows.Forms.RichTextBox
		Me.txtHidden = New System.Windows.Forms.TextBox
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.lblCurrentProcessDescription = New System.Windows.Forms.Label
		Me.lblOverallProcessDescription = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.ToolTip1.Active = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Text = "Collecting data..."
		Me.ClientSize = New System.Drawing.Size(330, 123)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.ControlBox = False
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Enabled = True
		Me.KeyPreview = False
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.HelpButton = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		Me.Name = "frmProgressDialog"
		Me.txtCurrentProcessDescription.Size = New System.Drawing.Size(205, 29)
		Me.txtCurrentProcessDescription.Location = New System.Drawing.Point(44, 54)
		Me.txtCurrentProcessDescription.TabIndex = 5
		Me.txtCurrentProcessDescription.Enabled = True
		Me.txtCurrentProcessDescription.Rtf = resources.GetString("txtCurrentProcessDescription.TextRTF")
		Me.txtCurrentProcessDescription.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtCurrentProcessDescription.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.txtCurrentProcessDescription.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
		Me.txtCurrentProcessDescription.Name = "txtCurrentProcessDescription"
		Me.txtOverallProcessDescription.Size = New System.Drawing.Size(207, 29)
		Me.txtOverallProcessDescription.Location = New System.Drawing.Point(44, 14)
		Me.txtOverallProcessDescription.TabIndex = 4
		Me.txtOverallProcessDescription.Enabled = True
		Me.txtOverallProcessDescription.Rtf = resources.GetString("txtOverallProcessDescription.TextRTF")
		Me.txtOverallProcessDescription.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtOverallProcessDescription.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.txtOverallProcessDescription.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
		Me.txtOverallProcessDescription.Name = "txtOverallProcessDescription"
		Me.txtHidden.AutoSize = False
		Me.txtHidden.Size = New System.Drawing.Size(75, 27)
		Me.txtHidden.Location = New System.Drawing.Point(10, 96)
		Me.txtHidden.TabIndex = 3
		Me.txtHidden.Text = "Hidden textbox"
		Me.txtHidden.Visible = False
		Me.txtHidden.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtHidden.AcceptsReturn = True
		Me.txtHidden.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
		Me.txtHidden.BackColor = System.Drawing.SystemColors.Window
		Me.txtHidden.CausesValidation = True
		Me.txtHidden.Enabled = True
		Me.txtHidden.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtHidden.HideSelection = True
		Me.txtHidden.ReadOnly = False
		Me.txtHidden.MaxLength = 0
		Me.txtHidden.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtHidden.Multiline = False
		Me.txtHidden.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtHidden.ScrollBars = System.Windows.Forms.ScrollBars.None
		Me.txtHidden.TabStop = True
		Me.txtHidden.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.txtHidden.Name = "txtHidden"
		Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.Size = New System.Drawing.Size(83, 25)
		Me.cmdCancel.Location = New System.Drawing.Point(120, 94)
		Me.cmdCancel.TabIndex = 0
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.CausesValidation = True
		Me.cmdCancel.Enabled = True
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.TabStop = True
		Me.cmdCancel.Name = "cmdCancel"
		Me.lblCurrentProcessDescription.Size = New System.Drawing.Size(321, 37)
		Me.lblCurrentProcessDescription.Location = New System.Drawing.Point(4, 52)
		Me.lblCurrentProcessDescription.TabIndex = 2
		Me.lblCurrentProcessDescription.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCurrentProcessDescription.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.lblCurrentProcessDescription.BackColor = System.Drawing.SystemColors.Control
		Me.lblCurrentProcessDescription.Enabled = True
		Me.lblCurrentProcessDescription.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCurrentProcessDescription.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCurrentProcessDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCurrentProcessDescription.UseMnemonic = True
		Me.lblCurrentProcessDescription.Visible = True
		Me.lblCurrentProcessDescription.AutoSize = False
		Me.lblCurrentProcessDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblCurrentProcessDescription.Name = "lblCurrentProcessDescription"
		Me.lblOverallProcessDescription.Size = New System.Drawing.Size(321, 39)
		Me.lblOverallProcessDescription.Location = New System.Drawing.Point(4, 8)
		Me.lblOverallProcessDescription.TabIndex = 1
		Me.lblOverallProcessDescription.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblOverallProcessDescription.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.lblOverallProcessDescription.BackColor = System.Drawing.SystemColors.Control
		Me.lblOverallProcessDescription.Enabled = True
		Me.lblOverallProcessDescription.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblOverallProcessDescription.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblOverallProcessDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblOverallProcessDescription.UseMnemonic = True
		Me.lblOverallProcessDescription.Visible = True
		Me.lblOverallProcessDescription.AutoSize = False
		Me.lblOverallProcessDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lblOverallProcessDescription.Name = "lblOverallProcessDescription"
		Me.Controls.Add(txtCurrentProcessDescription)
		Me.Controls.Add(txtOverallProcessDescription)
		Me.Controls.Add(txtHidden)
		Me.Controls.Add(cmdCancel)
		Me.Controls.Add(lblCurrentProcessDescription)
		Me.Controls.Add(lblOverallProcessDescription)
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
End Namespace
