' Stand-in for the hidden evaluation / activation notice that 008's LicenseManager shows
' (ActivationForm, missing from the first commit). It carries the controls LicenseManager sets;
' its evaluation button stays disabled (no evaluation is granted) and it only closes.
Public Class ActivationForm
    Inherits Form

    Public gd As Object
    Public pZ9NY As New Button With {.Text = "&Register", .Location = New Point(12, 150), .Size = New Size(90, 24)}
    Public MMWznZ As New Button With {.Text = "&Evaluate", .Enabled = False, .Location = New Point(108, 150), .Size = New Size(90, 24)}
    Public rDtLU As New Label With {.Location = New Point(12, 110), .Size = New Size(380, 18)}
    Public S4X0FZ As New Label With {.Location = New Point(12, 130), .Size = New Size(380, 18)}
    Public mu As New Label With {.Location = New Point(12, 12), .Size = New Size(380, 36)}
    Public mv As New Label With {.Location = New Point(12, 52), .Size = New Size(380, 18)}
    Public mw As New Label With {.Visible = False}
    Public mx As New Label With {.Visible = False}
    Private WithEvents closeButton As New Button With {.Text = "&Close", .DialogResult = DialogResult.Cancel, .Location = New Point(302, 150), .Size = New Size(90, 24)}

    Public Sub New()
        ClientSize = New Size(404, 186)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        CancelButton = closeButton
        Controls.AddRange(New Control() {mu, mv, mw, mx, rDtLU, S4X0FZ, pZ9NY, MMWznZ, closeButton})
    End Sub

End Class

''' <summary>Stand-in for the hidden sample licence key window: it shows no key.</summary>
Public Class SampleLicenseKeyForm
    Inherits Form

    Public strcmd As String = "NONE"

    Public Sub New()
        Text = "Sample License Key"
        ClientSize = New Size(300, 60)
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(New Label With {.Text = "No sample license key is available.", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub

End Class
