Namespace ReportScheduling
''' <summary>
''' Help > Tips: one tip at a time from Tips.txt of the program folder (one tip a line); Next Tip
''' steps through them.
''' </summary>
Friend Class frmTips
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the trimmed, non-blank lines of Tips.txt. _current indexes the tip shown, starting at
    ''' 0.
    ''' </summary>
    Private _tips As New List(Of String)
    Private _current As Integer
    Friend WithEvents lblTip As New Label With {.BorderStyle = BorderStyle.Fixed3D, .BackColor = SystemColors.Window, .Padding = New Padding(8)}
    Friend WithEvents cmdNext As New Button With {.Text = "&Next Tip"}
    Friend WithEvents cmdClose As New Button With {.Text = "&Close", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmTips"
        Me.Text = "Tips"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(400, 180)
        lblTip.SetBounds(12, 12, 376, 120)
        cmdNext.SetBounds(232, 145, 75, 25) : cmdClose.SetBounds(313, 145, 75, 25)
        Me.Controls.AddRange(New Control() {lblTip, cmdNext, cmdClose})
        Me.CancelButton = cmdClose
    End Sub

    Private Sub frmTips_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim strPath As String = NTFSAuditorCommon.mGlob.ProgramFilePath("Tips.txt", True)
        If IO.File.Exists(strPath) Then
            ' Blank lines are skipped so they do not become empty tips.
            For Each strLine As String In IO.File.ReadAllLines(strPath)
                If Trim(strLine) <> "" Then _tips.Add(Trim(strLine))
            Next
        End If
        ' Next is enabled only with two or more tips, which also keeps cmdNext_Click from taking
        ' Mod of zero.
        cmdNext.Enabled = _tips.Count > 1
        lblTip.Text = IIf(_tips.Count = 0, "The file '" & strPath & "' was not found.", If(_tips.Count > 0, _tips(0), ""))
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        ' Wraps around: with 3 tips and _current at 2, (2 + 1) Mod 3 returns to tip 0.
        _current = (_current + 1) Mod _tips.Count
        lblTip.Text = _tips(_current)
    End Sub
End Class
End Namespace
