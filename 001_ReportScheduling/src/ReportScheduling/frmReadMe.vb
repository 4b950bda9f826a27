Namespace ReportScheduling
''' <summary>
''' Help > Readme: shows a text file of the program folder, read-only (frmLicense shows
''' License.txt the same way).
''' </summary>
Friend Class frmReadMe
    Inherits System.Windows.Forms.Form

    Protected FileName As String = "ReadMe.txt"
    Friend WithEvents txtText As New RichTextBox With {.ReadOnly = True, .BackColor = SystemColors.Window}
    Friend WithEvents cmdClose As New Button With {.Text = "&Close", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmReadMe"
        Me.Text = "Readme"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.ClientSize = New Size(560, 420)
        txtText.SetBounds(8, 8, 544, 370) : txtText.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cmdClose.SetBounds(477, 387, 75, 25) : cmdClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.Controls.AddRange(New Control() {txtText, cmdClose})
        Me.CancelButton = cmdClose
    End Sub

    Private Sub frmReadMe_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim strPath As String = NTFSAuditorCommon.mGlob.ProgramFilePath(FileName, True)
        If IO.File.Exists(strPath) Then
            txtText.Text = IO.File.ReadAllText(strPath)
        Else
            txtText.Text = "The file '" & strPath & "' was not found."
        End If
    End Sub
End Class

''' <summary>
''' About > License Agreement: License.txt of the program folder (About enables the button only
''' when that file exists).
''' </summary>
Friend Class frmLicense
    Inherits frmReadMe

    Public Sub New()
        Me.Name = "frmLicense"
        Me.Text = "License Agreement"
        FileName = "License.txt"
    End Sub
End Class
End Namespace
