Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmServerSelection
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
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.HolderPanel = New System.Windows.Forms.Panel
        Me.ControlsGroupBox = New System.Windows.Forms.GroupBox
        Me.ServerListBox = New System.Windows.Forms.CheckedListBox
        Me.ClearAllButton = New System.Windows.Forms.Button
        Me.SelectAllButton = New System.Windows.Forms.Button
        Me.ApplyAllButton = New System.Windows.Forms.Button
        Me.HolderPanel.SuspendLayout()
        Me.ControlsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(384, 201)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(308, 201)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(70, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'HolderPanel
        '
        Me.HolderPanel.Controls.Add(Me.ControlsGroupBox)
        Me.HolderPanel.Controls.Add(Me.ClearAllButton)
        Me.HolderPanel.Controls.Add(Me.SelectAllButton)
        Me.HolderPanel.Controls.Add(Me.ApplyAllButton)
        Me.HolderPanel.Controls.Add(Me.cmdCancel)
        Me.HolderPanel.Controls.Add(Me.OkButton)
        Me.HolderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HolderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HolderPanel.Name = "pnlHolder"
        Me.HolderPanel.Size = New System.Drawing.Size(457, 227)
        Me.HolderPanel.TabIndex = 2
        '
        'ControlsGroupBox
        '
        Me.ControlsGroupBox.Controls.Add(Me.ServerListBox)
        Me.ControlsGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.ControlsGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.ControlsGroupBox.Name = "gbControlsHolder"
        Me.ControlsGroupBox.Size = New System.Drawing.Size(457, 195)
        Me.ControlsGroupBox.TabIndex = 8
        Me.ControlsGroupBox.TabStop = False
        '
        'ServerListBox
        '
        Me.ServerListBox.CheckOnClick = True
        Me.ServerListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServerListBox.FormattingEnabled = True
        Me.ServerListBox.Items.AddRange(New Object() {" "})
        Me.ServerListBox.Location = New System.Drawing.Point(3, 16)
        Me.ServerListBox.Name = "chklstServer"
        Me.ServerListBox.Size = New System.Drawing.Size(451, 169)
        Me.ServerListBox.TabIndex = 2
        '
        'ClearAllButton
        '
        Me.ClearAllButton.Location = New System.Drawing.Point(88, 201)
        Me.ClearAllButton.Name = "cmdClearAll"
        Me.ClearAllButton.Size = New System.Drawing.Size(70, 23)
        Me.ClearAllButton.TabIndex = 6
        Me.ClearAllButton.Text = "&Clear all"
        Me.ClearAllButton.UseVisualStyleBackColor = True
        '
        'SelectAllButton
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(12, 201)
        Me.SelectAllButton.Name = "CmdSelectAll"
        Me.SelectAllButton.Size = New System.Drawing.Size(70, 23)
        Me.SelectAllButton.TabIndex = 5
        Me.SelectAllButton.Text = "&Select all"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'ApplyAllButton
        '
        Me.ApplyAllButton.Location = New System.Drawing.Point(173, 201)
        Me.ApplyAllButton.Name = "cmdApplyAll"
        Me.ApplyAllButton.Size = New System.Drawing.Size(100, 23)
        Me.ApplyAllButton.TabIndex = 4
        Me.ApplyAllButton.Text = "Apply to reports..."
        Me.ApplyAllButton.UseVisualStyleBackColor = True
        '
        'frmServerSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(457, 227)
        Me.ControlBox = False
        Me.Controls.Add(Me.HolderPanel)
        ' The title before the border style: Mono sizes a dialog with no control box and no title without a caption, and keeps that size when the title comes.
        Me.Text = "Select Server(s)"
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmServerSelection"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.HolderPanel.ResumeLayout(False)
        Me.ControlsGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ApplyAllButton As System.Windows.Forms.Button
    Friend WithEvents ClearAllButton As System.Windows.Forms.Button
    Friend WithEvents SelectAllButton As System.Windows.Forms.Button
    Friend WithEvents HolderPanel As System.Windows.Forms.Panel
    Friend WithEvents ControlsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ServerListBox As System.Windows.Forms.CheckedListBox
End Class
End Namespace
