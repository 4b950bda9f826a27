Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimePeriodSelectionByreports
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
        Me.TimePeriodSplitter = New System.Windows.Forms.SplitContainer
        Me.TimePeriodList = New System.Windows.Forms.CheckedListBox
        Me.ActionToolStrip = New System.Windows.Forms.ToolStrip
        Me.SelectionLabel = New System.Windows.Forms.ToolStripLabel
        Me.ApplyToServerButton = New System.Windows.Forms.Button
        Me.CancelTimePeriodButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.ClearAllButton = New System.Windows.Forms.Button
        Me.SelectAllButton = New System.Windows.Forms.Button
        Me.TimePeriodSplitter.Panel1.SuspendLayout()
        Me.TimePeriodSplitter.Panel2.SuspendLayout()
        Me.TimePeriodSplitter.SuspendLayout()
        Me.ActionToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TimePeriodSplitter
        '
        Me.TimePeriodSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimePeriodSplitter.Location = New System.Drawing.Point(0, 0)
        Me.TimePeriodSplitter.Name = "SplitContainer_TimePeriodSelection"
        Me.TimePeriodSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'TimePeriodSplitter.Panel1
        '
        Me.TimePeriodSplitter.Panel1.Controls.Add(Me.TimePeriodList)
        Me.TimePeriodSplitter.Panel1.Controls.Add(Me.ActionToolStrip)
        '
        'TimePeriodSplitter.Panel2
        '
        Me.TimePeriodSplitter.Panel2.Controls.Add(Me.ApplyToServerButton)
        Me.TimePeriodSplitter.Panel2.Controls.Add(Me.CancelTimePeriodButton)
        Me.TimePeriodSplitter.Panel2.Controls.Add(Me.OkButton)
        Me.TimePeriodSplitter.Panel2.Controls.Add(Me.ClearAllButton)
        Me.TimePeriodSplitter.Panel2.Controls.Add(Me.SelectAllButton)
        Me.TimePeriodSplitter.Size = New System.Drawing.Size(386, 237)
        Me.TimePeriodSplitter.SplitterDistance = 206
        Me.TimePeriodSplitter.TabIndex = 0
        '
        'TimePeriodList
        '
        Me.TimePeriodList.CheckOnClick = True
        Me.TimePeriodList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimePeriodList.FormattingEnabled = True
        Me.TimePeriodList.Location = New System.Drawing.Point(0, 25)
        Me.TimePeriodList.Name = "chlTimeSelection"
        Me.TimePeriodList.Size = New System.Drawing.Size(386, 169)
        Me.TimePeriodList.TabIndex = 2
        '
        'ActionToolStrip
        '
        Me.ActionToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ActionToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectionLabel})
        Me.ActionToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ActionToolStrip.Name = "ToolStrip1"
        Me.ActionToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ActionToolStrip.Size = New System.Drawing.Size(386, 25)
        Me.ActionToolStrip.TabIndex = 1
        Me.ActionToolStrip.Text = "ToolStrip1"
        '
        'SelectionLabel
        '
        Me.SelectionLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SelectionLabel.Name = "ToolStripLabel1"
        Me.SelectionLabel.Size = New System.Drawing.Size(117, 22)
        Me.SelectionLabel.Text = "Select time periods for "
        '
        'ApplyToServerButton
        '
        Me.ApplyToServerButton.Location = New System.Drawing.Point(159, 3)
        Me.ApplyToServerButton.Name = "Button_applyserver_Timeperiod"
        Me.ApplyToServerButton.Size = New System.Drawing.Size(60, 23)
        Me.ApplyToServerButton.TabIndex = 4
        Me.ApplyToServerButton.Text = "Apply to servers"
        Me.ApplyToServerButton.UseVisualStyleBackColor = True
        '
        'CancelTimePeriodButton
        '
        Me.CancelTimePeriodButton.Location = New System.Drawing.Point(315, 3)
        Me.CancelTimePeriodButton.Name = "Button_Cancel_Timeperiod"
        Me.CancelTimePeriodButton.Size = New System.Drawing.Size(60, 23)
        Me.CancelTimePeriodButton.TabIndex = 3
        Me.CancelTimePeriodButton.Text = "&Cancel"
        Me.CancelTimePeriodButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(237, 3)
        Me.OkButton.Name = "Button_OK_Timeperiod"
        Me.OkButton.Size = New System.Drawing.Size(60, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'ClearAllButton
        '
        Me.ClearAllButton.Location = New System.Drawing.Point(81, 3)
        Me.ClearAllButton.Name = "Button_clearall_Timeperiod"
        Me.ClearAllButton.Size = New System.Drawing.Size(60, 23)
        Me.ClearAllButton.TabIndex = 1
        Me.ClearAllButton.Text = "&Clear all"
        Me.ClearAllButton.UseVisualStyleBackColor = True
        '
        'SelectAllButton
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(3, 3)
        Me.SelectAllButton.Name = "Button_Selectall_Timeperiod"
        Me.SelectAllButton.Size = New System.Drawing.Size(60, 23)
        Me.SelectAllButton.TabIndex = 0
        Me.SelectAllButton.Text = "&Select all"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'frmTimePeriodSelectionByreports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(386, 237)
        Me.ControlBox = False
        Me.Controls.Add(Me.TimePeriodSplitter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmTimePeriodSelectionByreports"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select time periods"
        Me.TimePeriodSplitter.Panel1.ResumeLayout(False)
        Me.TimePeriodSplitter.Panel1.PerformLayout()
        Me.TimePeriodSplitter.Panel2.ResumeLayout(False)
        Me.TimePeriodSplitter.ResumeLayout(False)
        Me.ActionToolStrip.ResumeLayout(False)
        Me.ActionToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TimePeriodSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents ApplyToServerButton As System.Windows.Forms.Button
    Friend WithEvents CancelTimePeriodButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ClearAllButton As System.Windows.Forms.Button
    Friend WithEvents SelectAllButton As System.Windows.Forms.Button
    Friend WithEvents TimePeriodList As System.Windows.Forms.CheckedListBox
    Friend WithEvents ActionToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents SelectionLabel As System.Windows.Forms.ToolStripLabel
End Class
End Namespace
