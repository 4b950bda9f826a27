' A dialog that collects an export folder and a file name, with a timestamped-export box checked
' at start. Browse fills the path from a folder picker, and each change to the file name enables
' OK only while it holds text. OK and Cancel only set DialogResult, so the caller reads the fields
' after the dialog closes.
Namespace NTFSAUDITOR
Public Class CustomView
#Region "Internal Member Variables"


#End Region

#Region "INITIALIZE"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, because it sets a control that the designer code
        ' creates.
        InitializeDialog()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub InitializeDialog()
        Try
            TimestampedExportCheck.CheckState = CheckState.Checked
        Catch ex As Exception
            'Ignore those exceptions whilst initializing the form properties
        End Try
    End Sub
#End Region
#Region "FormEventHandlers"

    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim DirChooser As New System.Windows.Forms.FolderBrowserDialog
        Try
            DirChooser.Description = "Select the destination folder to export the data"
            If DirChooser.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The path box is left unchanged when the picker returns no path.
                If Not DirChooser.SelectedPath Is Nothing Then
                    ExportPathBox.Text = DirChooser.SelectedPath
                End If
            End If

        Catch excp As Exception
            'Ignore all the exceptions
        Finally
            ' Runs on OK, on cancel and on an exception, so the picker is always released.
            DirChooser.Dispose()
        End Try

    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Setting DialogResult closes a modal form and returns this value from ShowDialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelActionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelActionButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
 
    Private Sub FileNameBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileNameBox.TextChanged
        ' An emptied file name disables OK again, so the dialog cannot be accepted without a name.
        If FileNameBox.TextLength = 0 Then
            OkButton.Enabled = False
        Else
            OkButton.Enabled = True
        End If
    End Sub

   

   
    Private Sub ExportDescriptionLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportDescriptionLabel.Click

    End Sub

    Private Sub CustomView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

   
#End Region
#Region "Private Members"

#End Region
#Region "Public Members"


#End Region
End Class
End Namespace
