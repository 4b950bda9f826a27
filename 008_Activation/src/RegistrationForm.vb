' Stand-in for the hidden registration dialog b.RegistrationForm (missing from the first commit) that
' LicenseManager.ShowRegistrationDialog opens; written in 008 because it takes a LicenseManager.
Namespace b
    ''' <summary>
    ''' Stand-in for the hidden registration (About and licence activation) dialog that
    ''' LicenseManager.ShowRegistrationDialog opens, missing from the first commit. It shows the
    ''' caption, the message and the licence state LicenseManager reads, hands Activate on to
    ''' LicenseManager.ConfigureLicense (the licence-key dialog), and, where allowed, lets the data
    ''' folder be changed through the caller's callback. It grants nothing by itself.
    ''' </summary>
    Friend Class RegistrationForm
        Inherits Form

        Private ReadOnly _manager As LicenseManager
        Private ReadOnly _appDataPath As String
        ''' <summary>
        ''' Either callback may be Nothing; each is checked before it is called.
        ''' </summary>
        Private ReadOnly _pathChanged As LicenseManager.AppDataPathHandler
        Private ReadOnly _activated As LicenseManager.LicenseTypeHandler
        ''' <summary>
        ''' The controls are set at fixed pixel positions inside the 452 by 211 client area that the
        ''' constructor sets.
        ''' </summary>
        Private ReadOnly _licenseText As New Label With {.Location = New Point(110, 60), .Size = New Size(330, 50)}
        Private ReadOnly _pathTextBox As New TextBox With {.Location = New Point(110, 135), .Size = New Size(250, 21)}
        Private WithEvents _browseButton As New Button With {.Text = "&Browse...", .Location = New Point(365, 134), .Size = New Size(75, 23)}
        Private WithEvents _activateButton As New Button With {.Text = "&Activate...", .Location = New Point(204, 175), .Size = New Size(75, 24)}
        Private WithEvents _okButton As New Button With {.Text = "OK", .Location = New Point(285, 175), .Size = New Size(75, 24)}
        ''' <summary>
        ''' DialogResult Cancel on this button, together with CancelButton = _closeButton, lets both
        ''' the button and Esc end a modal dialog with Cancel.
        ''' </summary>
        Private WithEvents _closeButton As New Button With {.Text = "&Close", .DialogResult = DialogResult.Cancel, .Location = New Point(365, 175), .Size = New Size(75, 24)}

        ''' <summary>
        ''' The path box starts at appDataPath, or at defaultPath when appDataPath is null or empty.
        ''' </summary>
        Public Sub New(ByVal manager As LicenseManager, ByVal isRequired As Boolean, ByVal context As Object, ByVal caption As String, ByVal message As String, ByVal appDataPath As String, ByVal defaultPath As String, ByVal allowPathChange As Boolean, ByVal pathChangedCallback As LicenseManager.AppDataPathHandler, ByVal activatedCallback As LicenseManager.LicenseTypeHandler)
            _manager = manager
            _appDataPath = appDataPath
            _pathChanged = pathChangedCallback
            _activated = activatedCallback
            Text = caption
            Name = "RegistrationForm"
            ClientSize = New Size(452, 211)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            CancelButton = _closeButton
            Dim logo As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(88, 88), .SizeMode = PictureBoxSizeMode.Zoom}
            ' context is used only when it is an Image; anything else leaves the logo box empty.
            If TypeOf context Is Image Then logo.Image = CType(context, Image)
            _pathTextBox.Text = If(String.IsNullOrEmpty(appDataPath), defaultPath, appDataPath)
            ' With allowPathChange False the path shows but cannot be edited and OK is hidden, so
            ' the dialog can end only with Cancel.
            _pathTextBox.Enabled = allowPathChange
            _browseButton.Enabled = allowPathChange
            _okButton.Visible = allowPathChange
            Controls.AddRange(New Control() {logo, New Label With {.Text = message, .Location = New Point(110, 12), .Size = New Size(330, 44)}, _licenseText,
                              New Label With {.Text = "Data folder:", .Location = New Point(110, 115), .Size = New Size(330, 17)}, _pathTextBox, _browseButton, _activateButton, _okButton, _closeButton})
            ShowLicenseState()
        End Sub

        Private Sub ShowLicenseState()
            If _manager.IsLicensed Then
                ' LicenseType and Owner are read again on each call, so after Activate the label
                ' shows what the manager now holds.
                _licenseText.Text = "License Type: " & _manager.LicenseType & vbCrLf & "Owner: " & _manager.Owner
            Else
                _licenseText.Text = "This copy is not activated."
            End If
        End Sub

        Private Sub OnActivate(ByVal sender As Object, ByVal e As EventArgs) Handles _activateButton.Click
            ' A result of None skips both notices; any other kind raises the manager's change
            ' notice first and then calls the caller's callback.
            Dim kind As LicenseManager.LicenseKind = _manager.ConfigureLicense()
            If kind <> LicenseManager.LicenseKind.None Then
                _manager.RaiseChanged()
                If _activated IsNot Nothing Then _activated(kind)
            End If
            ' The label is refreshed even when activation gave None.
            ShowLicenseState()
        End Sub

        Private Sub OnBrowse(ByVal sender As Object, ByVal e As EventArgs) Handles _browseButton.Click
            ' The browser opens at the folder now in the box, and a cancelled browse leaves the
            ' text as it was.
            Using dialog As New FolderBrowserDialog With {.SelectedPath = _pathTextBox.Text}
                If dialog.ShowDialog(Me) = DialogResult.OK Then _pathTextBox.Text = dialog.SelectedPath
            End Using
        End Sub

        Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
            ' The callback fires only for a non-empty path that differs from the original ignoring
            ' case, so C:\Data against c:\data makes no call; it gets the old path first, then the
            ' new one.
            If _pathChanged IsNot Nothing AndAlso _pathTextBox.Text <> "" AndAlso String.Compare(_pathTextBox.Text, _appDataPath, True) <> 0 Then
                _pathChanged(_appDataPath, _pathTextBox.Text)
            End If
            ' Setting DialogResult ends a modal dialog with OK whether or not the path changed.
            DialogResult = DialogResult.OK
        End Sub

    End Class
End Namespace
