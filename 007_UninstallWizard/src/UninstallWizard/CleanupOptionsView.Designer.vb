Namespace UninstallWizard
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CleanupOptionsView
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
        Me.CleanupWarningLabel = New System.Windows.Forms.Label
        Me.UninstallWarningLabel = New System.Windows.Forms.Label
        Me.UninstallOption = New System.Windows.Forms.RadioButton
        Me.CleanupWorkerFilesOption = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'CleanupWarningLabel
        '
        Me.CleanupWarningLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CleanupWarningLabel.Location = New System.Drawing.Point(60, 107)
        Me.CleanupWarningLabel.Name = "Label1"
        Me.CleanupWarningLabel.Size = New System.Drawing.Size(510, 31)
        Me.CleanupWarningLabel.TabIndex = 1
        Me.CleanupWarningLabel.Text = "Remove all application files and uninstall NTFS Security Auditor application fro" & _
            "m the machine.  Also cleanup all scheduled tasks, log file, exported files and o" & _
            "ther reports settings."
        '
        'UninstallWarningLabel
        '
        Me.UninstallWarningLabel.AutoSize = True
        Me.UninstallWarningLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.UninstallWarningLabel.Location = New System.Drawing.Point(63, 55)
        Me.UninstallWarningLabel.Name = "Label2"
        Me.UninstallWarningLabel.Size = New System.Drawing.Size(450, 13)
        Me.UninstallWarningLabel.TabIndex = 7
        Me.UninstallWarningLabel.Text = "Remove all application files and uninstall NTFS Security Auditor application fro" & _
            "m the machine."
        '
        'UninstallOption
        '
        Me.UninstallOption.AutoSize = True
        Me.UninstallOption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UninstallOption.Location = New System.Drawing.Point(26, 35)
        Me.UninstallOption.Name = "UninstallNTFSAuditorOption"
        Me.UninstallOption.Size = New System.Drawing.Size(264, 17)
        Me.UninstallOption.TabIndex = 8
        Me.UninstallOption.TabStop = True
        Me.UninstallOption.Text = "Uninstall NTFS Security Auditor application"
        Me.UninstallOption.UseVisualStyleBackColor = True
        '
        'CleanupWorkerFilesOption
        '
        Me.CleanupWorkerFilesOption.AutoSize = True
        Me.CleanupWorkerFilesOption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CleanupWorkerFilesOption.Location = New System.Drawing.Point(26, 87)
        Me.CleanupWorkerFilesOption.Name = "CleanupWorkerFilesOption"
        Me.CleanupWorkerFilesOption.Size = New System.Drawing.Size(449, 17)
        Me.CleanupWorkerFilesOption.TabIndex = 9
        Me.CleanupWorkerFilesOption.TabStop = True
        Me.CleanupWorkerFilesOption.Text = "Uninstall NTFS Security Auditor application and cleanup application settings"
        Me.CleanupWorkerFilesOption.UseVisualStyleBackColor = True
        '
        'CleanupOptionsView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CleanupWorkerFilesOption)
        Me.Controls.Add(Me.UninstallOption)
        Me.Controls.Add(Me.UninstallWarningLabel)
        Me.Controls.Add(Me.CleanupWarningLabel)
        Me.Description = "Cleaning up the information based on your selection"
        Me.Name = "CleanupOptionsView"
        Me.Size = New System.Drawing.Size(582, 247)
        Me.Title = "Cleanup Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CleanupWarningLabel As System.Windows.Forms.Label
    Friend WithEvents UninstallWarningLabel As System.Windows.Forms.Label
    Friend WithEvents UninstallOption As System.Windows.Forms.RadioButton
    Friend WithEvents CleanupWorkerFilesOption As System.Windows.Forms.RadioButton

End Class
End Namespace
