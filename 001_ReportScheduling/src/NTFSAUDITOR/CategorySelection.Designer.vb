Imports Pelvera.Office.Application.UI
Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CategorySelection
    Inherits FormView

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
        Me.ArchivesOption = New System.Windows.Forms.RadioButton()
        Me.ArchivesHeadingLabel = New System.Windows.Forms.Label()
        Me.ArchivesDetailLabel = New System.Windows.Forms.Label()
        Me.ReportsOption = New System.Windows.Forms.RadioButton()
        Me.ReportsHeadingLabel = New System.Windows.Forms.Label()
        Me.ReportsDetailLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ArchivesOption
        '
        Me.ArchivesOption.AutoSize = True
        Me.ArchivesOption.Location = New System.Drawing.Point(68, 21)
        Me.ArchivesOption.Name = "optArchives"
        Me.ArchivesOption.Size = New System.Drawing.Size(126, 17)
        Me.ArchivesOption.TabIndex = 0
        Me.ArchivesOption.TabStop = True
        Me.ArchivesOption.Text = "Compare by archives"
        Me.ArchivesOption.UseVisualStyleBackColor = True
        '
        'ArchivesHeadingLabel
        '
        Me.ArchivesHeadingLabel.AutoSize = True
        Me.ArchivesHeadingLabel.Location = New System.Drawing.Point(87, 41)
        Me.ArchivesHeadingLabel.Name = "Label1"
        Me.ArchivesHeadingLabel.Size = New System.Drawing.Size(64, 13)
        Me.ArchivesHeadingLabel.TabIndex = 1
        Me.ArchivesHeadingLabel.Text = "Description:"
        '
        'ArchivesDetailLabel
        '
        Me.ArchivesDetailLabel.AutoSize = True
        Me.ArchivesDetailLabel.Location = New System.Drawing.Point(87, 63)
        Me.ArchivesDetailLabel.Name = "Label2"
        Me.ArchivesDetailLabel.Size = New System.Drawing.Size(432, 13)
        Me.ArchivesDetailLabel.TabIndex = 2
        Me.ArchivesDetailLabel.Text = "Compares all the reports present inside reference archive with other compared arch" & _
            "ives."
        '
        'ReportsOption
        '
        Me.ReportsOption.AutoSize = True
        Me.ReportsOption.Location = New System.Drawing.Point(68, 107)
        Me.ReportsOption.Name = "optReports"
        Me.ReportsOption.Size = New System.Drawing.Size(124, 17)
        Me.ReportsOption.TabIndex = 3
        Me.ReportsOption.TabStop = True
        Me.ReportsOption.Text = "Compare by  reports"
        Me.ReportsOption.UseVisualStyleBackColor = True
        '
        'ReportsHeadingLabel
        '
        Me.ReportsHeadingLabel.AutoSize = True
        Me.ReportsHeadingLabel.Location = New System.Drawing.Point(87, 136)
        Me.ReportsHeadingLabel.Name = "Label3"
        Me.ReportsHeadingLabel.Size = New System.Drawing.Size(64, 13)
        Me.ReportsHeadingLabel.TabIndex = 4
        Me.ReportsHeadingLabel.Text = "Description:"
        '
        'ReportsDetailLabel
        '
        Me.ReportsDetailLabel.AutoSize = True
        Me.ReportsDetailLabel.Location = New System.Drawing.Point(87, 160)
        Me.ReportsDetailLabel.Name = "Label4"
        Me.ReportsDetailLabel.Size = New System.Drawing.Size(548, 13)
        Me.ReportsDetailLabel.TabIndex = 5
        Me.ReportsDetailLabel.Text = "Compares the  reports of  one Machine/Domain  against any other Machine/Domain pre" & _
            "sent in different archives."
        '
        'CategorySelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ReportsDetailLabel)
        Me.Controls.Add(Me.ReportsHeadingLabel)
        Me.Controls.Add(Me.ReportsOption)
        Me.Controls.Add(Me.ArchivesDetailLabel)
        Me.Controls.Add(Me.ArchivesHeadingLabel)
        Me.Controls.Add(Me.ArchivesOption)
        Me.Name = "CategorySelection"
        Me.Size = New System.Drawing.Size(560, 255)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ArchivesOption As System.Windows.Forms.RadioButton
    Friend WithEvents ArchivesHeadingLabel As System.Windows.Forms.Label
    Friend WithEvents ArchivesDetailLabel As System.Windows.Forms.Label
    Friend WithEvents ReportsOption As System.Windows.Forms.RadioButton
    Friend WithEvents ReportsHeadingLabel As System.Windows.Forms.Label
    Friend WithEvents ReportsDetailLabel As System.Windows.Forms.Label

End Class
End Namespace
