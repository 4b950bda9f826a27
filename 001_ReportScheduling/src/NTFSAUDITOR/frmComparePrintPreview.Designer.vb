Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComparePrintPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmComparePrintPreview))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ExportButton = New System.Windows.Forms.ToolStripButton
        Me.PrintPreviewButton = New System.Windows.Forms.ToolStripButton
        Me.PropertiesButton = New System.Windows.Forms.ToolStripButton
        Me.AuxiliaryButton = New System.Windows.Forms.ToolStripButton
        Me.PreviewPanel = New System.Windows.Forms.Panel
        Me.PreviewBrowser = New System.Windows.Forms.WebBrowser
        Me.PrintDialog = New System.Windows.Forms.PrintDialog
        Me.PageSetupDialog = New System.Windows.Forms.PageSetupDialog
        Me.MainToolStrip.SuspendLayout()
        Me.PreviewPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportButton, Me.PrintPreviewButton, Me.PropertiesButton, Me.AuxiliaryButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.Size = New System.Drawing.Size(500, 25)
        Me.MainToolStrip.TabIndex = 0
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'ExportButton
        '
        Me.ExportButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ExportButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ExportButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportButton.Name = "ToolStripButton1"
        Me.ExportButton.Size = New System.Drawing.Size(43, 22)
        Me.ExportButton.Text = "Export"
        '
        'PrintPreviewButton
        '
        Me.PrintPreviewButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PrintPreviewButton.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.PrintPreviewButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintPreviewButton.Name = "ToolStripButton2"
        Me.PrintPreviewButton.Size = New System.Drawing.Size(62, 22)
        Me.PrintPreviewButton.Text = "Pagesetup"
        '
        'PropertiesButton
        '
        Me.PropertiesButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PropertiesButton.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.PropertiesButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PropertiesButton.Name = "ToolStripButton3"
        Me.PropertiesButton.Size = New System.Drawing.Size(33, 22)
        Me.PropertiesButton.Text = "Print"
        '
        'AuxiliaryButton
        '
        Me.AuxiliaryButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.AuxiliaryButton.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.AuxiliaryButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AuxiliaryButton.Name = "ToolStripButton4"
        Me.AuxiliaryButton.Size = New System.Drawing.Size(91, 22)
        Me.AuxiliaryButton.Text = "ToolStripButton4"
        '
        'PreviewPanel
        '
        Me.PreviewPanel.Controls.Add(Me.PreviewBrowser)
        Me.PreviewPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewPanel.Location = New System.Drawing.Point(0, 25)
        Me.PreviewPanel.Name = "Panel1"
        Me.PreviewPanel.Size = New System.Drawing.Size(500, 350)
        Me.PreviewPanel.TabIndex = 1
        '
        'PreviewBrowser
        '
        Me.PreviewBrowser.AllowWebBrowserDrop = False
        Me.PreviewBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewBrowser.IsWebBrowserContextMenuEnabled = False
        Me.PreviewBrowser.Location = New System.Drawing.Point(0, 0)
        Me.PreviewBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.PreviewBrowser.Name = "WebBrowser1"
        Me.PreviewBrowser.Size = New System.Drawing.Size(500, 350)
        Me.PreviewBrowser.TabIndex = 0
        '
        'PrintDialog
        '
        Me.PrintDialog.UseEXDialog = True
        '
        'frmComparePrintPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 375)
        Me.Controls.Add(Me.PreviewPanel)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Name = "frmComparePrintPreview"
        Me.Text = "TestWebBrowser"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.PreviewPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents PreviewPanel As System.Windows.Forms.Panel
    Friend WithEvents PreviewBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents ExportButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintPreviewButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PropertiesButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents AuxiliaryButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents PageSetupDialog As System.Windows.Forms.PageSetupDialog
End Class
End Namespace
