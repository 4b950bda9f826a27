Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportSettings
    Inherits Pelvera.Office.Application.UI.FormView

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
        Me.ShowResultsRadio = New System.Windows.Forms.RadioButton
        Me.ExportResultsRadio = New System.Windows.Forms.RadioButton
        Me.ExportOptionsGroup = New System.Windows.Forms.GroupBox
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.ExportPathTextBox = New System.Windows.Forms.TextBox
        Me.FormatValueLabel = New System.Windows.Forms.Label
        Me.FormatCaptionLabel = New System.Windows.Forms.Label
        Me.PathCaptionLabel = New System.Windows.Forms.Label
        Me.ExportOptionsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShowResultsRadio
        '
        Me.ShowResultsRadio.AutoSize = True
        Me.ShowResultsRadio.Location = New System.Drawing.Point(83, 28)
        Me.ShowResultsRadio.Name = "optShowresults"
        Me.ShowResultsRadio.Size = New System.Drawing.Size(136, 17)
        Me.ShowResultsRadio.TabIndex = 0
        Me.ShowResultsRadio.TabStop = True
        Me.ShowResultsRadio.Text = "&Show compared results"
        Me.ShowResultsRadio.UseVisualStyleBackColor = True
        '
        'ExportResultsRadio
        '
        Me.ExportResultsRadio.AutoSize = True
        Me.ExportResultsRadio.Location = New System.Drawing.Point(83, 71)
        Me.ExportResultsRadio.Name = "optExportresults"
        Me.ExportResultsRadio.Size = New System.Drawing.Size(142, 17)
        Me.ExportResultsRadio.TabIndex = 1
        Me.ExportResultsRadio.TabStop = True
        Me.ExportResultsRadio.Text = "&Export compared results"
        Me.ExportResultsRadio.UseVisualStyleBackColor = True
        '
        'ExportOptionsGroup
        '
        Me.ExportOptionsGroup.Controls.Add(Me.BrowseButton)
        Me.ExportOptionsGroup.Controls.Add(Me.ExportPathTextBox)
        Me.ExportOptionsGroup.Controls.Add(Me.FormatValueLabel)
        Me.ExportOptionsGroup.Controls.Add(Me.FormatCaptionLabel)
        Me.ExportOptionsGroup.Controls.Add(Me.PathCaptionLabel)
        Me.ExportOptionsGroup.Location = New System.Drawing.Point(98, 94)
        Me.ExportOptionsGroup.Name = "GroupBox1"
        Me.ExportOptionsGroup.Size = New System.Drawing.Size(443, 77)
        Me.ExportOptionsGroup.TabIndex = 2
        Me.ExportOptionsGroup.TabStop = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BrowseButton.Location = New System.Drawing.Point(346, 14)
        Me.BrowseButton.Name = "cmdExportBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(32, 21)
        Me.BrowseButton.TabIndex = 23
        Me.BrowseButton.Text = "..."
        Me.BrowseButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BrowseButton.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.BrowseButton.UseCompatibleTextRendering = True
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'ExportPathTextBox
        '
        Me.ExportPathTextBox.Location = New System.Drawing.Point(86, 14)
        Me.ExportPathTextBox.Name = "txtExportpath"
        Me.ExportPathTextBox.Size = New System.Drawing.Size(254, 21)
        Me.ExportPathTextBox.TabIndex = 22
        '
        'FormatValueLabel
        '
        Me.FormatValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FormatValueLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormatValueLabel.Location = New System.Drawing.Point(86, 52)
        Me.FormatValueLabel.Name = "lblformat"
        Me.FormatValueLabel.Size = New System.Drawing.Size(91, 15)
        Me.FormatValueLabel.TabIndex = 21
        Me.FormatValueLabel.Text = "HTML"
        '
        'FormatCaptionLabel
        '
        Me.FormatCaptionLabel.AutoSize = True
        Me.FormatCaptionLabel.Location = New System.Drawing.Point(6, 52)
        Me.FormatCaptionLabel.Name = "lblExportFormat"
        Me.FormatCaptionLabel.Size = New System.Drawing.Size(74, 13)
        Me.FormatCaptionLabel.TabIndex = 20
        Me.FormatCaptionLabel.Text = "Export format"
        '
        'PathCaptionLabel
        '
        Me.PathCaptionLabel.AutoSize = True
        Me.PathCaptionLabel.Location = New System.Drawing.Point(6, 17)
        Me.PathCaptionLabel.Name = "lblExportPath"
        Me.PathCaptionLabel.Size = New System.Drawing.Size(64, 13)
        Me.PathCaptionLabel.TabIndex = 19
        Me.PathCaptionLabel.Text = "Export path"
        '
        'ExportSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ExportOptionsGroup)
        Me.Controls.Add(Me.ExportResultsRadio)
        Me.Controls.Add(Me.ShowResultsRadio)
        Me.Name = "ExportSettings"
        Me.Size = New System.Drawing.Size(560, 255)
        Me.ExportOptionsGroup.ResumeLayout(False)
        Me.ExportOptionsGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ShowResultsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExportResultsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExportOptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ExportPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FormatValueLabel As System.Windows.Forms.Label
    Friend WithEvents FormatCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents PathCaptionLabel As System.Windows.Forms.Label

End Class
End Namespace
