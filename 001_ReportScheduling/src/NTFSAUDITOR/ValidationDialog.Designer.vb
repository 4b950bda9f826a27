Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ValidationDialog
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
        Me.OkButton = New System.Windows.Forms.Button
        Me.ReportListPanel = New System.Windows.Forms.Panel
        Me.ReportListView = New System.Windows.Forms.ListView
        Me.ReportNameColumn = New System.Windows.Forms.ColumnHeader
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ReportListPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(281, 233)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'ReportListPanel
        '
        Me.ReportListPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportListPanel.Controls.Add(Me.ReportListView)
        Me.ReportListPanel.Location = New System.Drawing.Point(1, 49)
        Me.ReportListPanel.Name = "Panel1"
        Me.ReportListPanel.Size = New System.Drawing.Size(431, 178)
        Me.ReportListPanel.TabIndex = 1
        '
        'ReportListView
        '
        Me.ReportListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ReportNameColumn})
        Me.ReportListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportListView.Location = New System.Drawing.Point(0, 0)
        Me.ReportListView.Name = "ListView1"
        Me.ReportListView.Size = New System.Drawing.Size(431, 178)
        Me.ReportListView.TabIndex = 0
        Me.ReportListView.UseCompatibleStateImageBehavior = False
        Me.ReportListView.View = System.Windows.Forms.View.Details
        '
        'ReportNameColumn
        '
        Me.ReportNameColumn.Text = "Report name"
        Me.ReportNameColumn.Width = 517
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.HeaderPanel.Controls.Add(Me.MessageLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel2"
        Me.HeaderPanel.Size = New System.Drawing.Size(435, 43)
        Me.HeaderPanel.TabIndex = 2
        '
        'MessageLabel
        '
        Me.MessageLabel.Location = New System.Drawing.Point(3, 0)
        Me.MessageLabel.Name = "Label1"
        Me.MessageLabel.Size = New System.Drawing.Size(412, 34)
        Me.MessageLabel.TabIndex = 0
        Me.MessageLabel.Text = "The following reports are not common among the selected compared archive(s).These " & _
            "reports will be left out during the comparison process."
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(365, 233)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'ValidationDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 262)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.ReportListPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ValidationDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Invalid reports"
        Me.ReportListPanel.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ReportListPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportListView As System.Windows.Forms.ListView
    Friend WithEvents ReportNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
