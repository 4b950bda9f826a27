Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomView
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ExportOptionsGroup = New System.Windows.Forms.GroupBox
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.TimestampedExportCheck = New System.Windows.Forms.CheckBox
        Me.FileNameBox = New System.Windows.Forms.TextBox
        Me.FileNameLabel = New System.Windows.Forms.Label
        Me.ExportPathBox = New System.Windows.Forms.TextBox
        Me.ExportPathLabel = New System.Windows.Forms.Label
        Me.ExportDescriptionLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelActionButton = New System.Windows.Forms.Button
        Me.ExportOptionsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'ExportOptionsGroup
        '
        Me.ExportOptionsGroup.Controls.Add(Me.BrowseButton)
        Me.ExportOptionsGroup.Controls.Add(Me.TimestampedExportCheck)
        Me.ExportOptionsGroup.Controls.Add(Me.FileNameBox)
        Me.ExportOptionsGroup.Controls.Add(Me.FileNameLabel)
        Me.ExportOptionsGroup.Controls.Add(Me.ExportPathBox)
        Me.ExportOptionsGroup.Controls.Add(Me.ExportPathLabel)
        Me.ExportOptionsGroup.Location = New System.Drawing.Point(0, 27)
        Me.ExportOptionsGroup.Name = "GroupBox1"
        Me.ExportOptionsGroup.Size = New System.Drawing.Size(318, 105)
        Me.ExportOptionsGroup.TabIndex = 0
        Me.ExportOptionsGroup.TabStop = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(285, 13)
        Me.BrowseButton.Name = "Button3"
        Me.BrowseButton.Size = New System.Drawing.Size(27, 20)
        Me.BrowseButton.TabIndex = 2
        Me.BrowseButton.Text = "..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'TimestampedExportCheck
        '
        Me.TimestampedExportCheck.AutoSize = True
        Me.TimestampedExportCheck.Location = New System.Drawing.Point(15, 82)
        Me.TimestampedExportCheck.Name = "chkTimestampedexport"
        Me.TimestampedExportCheck.Size = New System.Drawing.Size(194, 17)
        Me.TimestampedExportCheck.TabIndex = 4
        Me.TimestampedExportCheck.Text = "Export to a &time -stamped sub-folder"
        Me.TimestampedExportCheck.UseVisualStyleBackColor = True
        '
        'FileNameBox
        '
        Me.FileNameBox.Location = New System.Drawing.Point(80, 42)
        Me.FileNameBox.Name = "txtfilename"
        Me.FileNameBox.Size = New System.Drawing.Size(199, 20)
        Me.FileNameBox.TabIndex = 3
        '
        'FileNameLabel
        '
        Me.FileNameLabel.AutoSize = True
        Me.FileNameLabel.Location = New System.Drawing.Point(12, 45)
        Me.FileNameLabel.Name = "lblfilename"
        Me.FileNameLabel.Size = New System.Drawing.Size(57, 13)
        Me.FileNameLabel.TabIndex = 2
        Me.FileNameLabel.Text = "File &Name:"
        '
        'ExportPathBox
        '
        Me.ExportPathBox.BackColor = System.Drawing.SystemColors.Window
        Me.ExportPathBox.Location = New System.Drawing.Point(80, 13)
        Me.ExportPathBox.Name = "txtexportpath"
        Me.ExportPathBox.ReadOnly = True
        Me.ExportPathBox.Size = New System.Drawing.Size(199, 20)
        Me.ExportPathBox.TabIndex = 1
        '
        'ExportPathLabel
        '
        Me.ExportPathLabel.AutoSize = True
        Me.ExportPathLabel.Location = New System.Drawing.Point(12, 16)
        Me.ExportPathLabel.Name = "lblexportpath"
        Me.ExportPathLabel.Size = New System.Drawing.Size(65, 13)
        Me.ExportPathLabel.TabIndex = 0
        Me.ExportPathLabel.Text = "E&xport Path:"
        '
        'ExportDescriptionLabel
        '
        Me.ExportDescriptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportDescriptionLabel.Location = New System.Drawing.Point(4, 9)
        Me.ExportDescriptionLabel.Name = "lblExportDescription"
        Me.ExportDescriptionLabel.Size = New System.Drawing.Size(308, 14)
        Me.ExportDescriptionLabel.TabIndex = 1
        Me.ExportDescriptionLabel.Text = "Select the export path,file name for the report to be exported"
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(198, 143)
        Me.OkButton.Name = "cmdOk"
        Me.OkButton.Size = New System.Drawing.Size(54, 23)
        Me.OkButton.TabIndex = 5
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelActionButton
        '
        Me.CancelActionButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelActionButton.Location = New System.Drawing.Point(258, 143)
        Me.CancelActionButton.Name = "cmdCancel"
        Me.CancelActionButton.Size = New System.Drawing.Size(54, 23)
        Me.CancelActionButton.TabIndex = 6
        Me.CancelActionButton.Text = "&Cancel"
        Me.CancelActionButton.UseVisualStyleBackColor = True
        '
        'CustomView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(316, 170)
        Me.Controls.Add(Me.CancelActionButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ExportDescriptionLabel)
        Me.Controls.Add(Me.ExportOptionsGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CustomView"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export"
        Me.ExportOptionsGroup.ResumeLayout(False)
        Me.ExportOptionsGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExportOptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ExportDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents TimestampedExportCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FileNameBox As System.Windows.Forms.TextBox
    Friend WithEvents FileNameLabel As System.Windows.Forms.Label
    Friend WithEvents ExportPathBox As System.Windows.Forms.TextBox
    Friend WithEvents ExportPathLabel As System.Windows.Forms.Label
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelActionButton As System.Windows.Forms.Button
End Class
End Namespace
