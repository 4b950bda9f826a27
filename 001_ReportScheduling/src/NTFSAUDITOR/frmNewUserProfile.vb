Namespace NTFSAUDITOR
''' <summary>
''' Configuration Settings > User Connection Profiles > Add: user name (DOMAIN\User), password and
''' description of a new profile. The caller stores it when the dialog returns OK.
''' </summary>
Public Class frmNewUserProfile
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtUserName As New TextBox
    Friend WithEvents txtPassword As New TextBox With {.UseSystemPasswordChar = True}
    Friend WithEvents txtConfirmPassword As New TextBox With {.UseSystemPasswordChar = True}
    Friend WithEvents txtDescription As New TextBox
    Friend WithEvents cmdOK As New Button With {.Text = "&OK"}
    ''' <summary>
    ''' Because this button's DialogResult is Cancel, clicking it closes the dialog with Cancel and
    ''' no handler is needed. cmdOK has no DialogResult, so it closes the dialog only when
    ''' cmdOK_Click sets one.
    ''' </summary>
    Friend WithEvents cmdCancel As New Button With {.Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' The layout is built in code. Each label and text box pair gets its own row, 28 pixels below
    ''' the one before.
    ''' </summary>
    Public Sub New()
        Me.Name = "frmNewUserProfile"
        Me.Text = "New User Profile"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(360, 170)
        Dim y As Integer = 12
        ' Rows start at y = 12, so the four boxes land at 12, 40, 68 and 96. That leaves room for
        ' the buttons at 136.
        For Each pair As Object() In New Object()() {New Object() {"&User name:", txtUserName}, New Object() {"&Password:", txtPassword}, New Object() {"C&onfirm password:", txtConfirmPassword}, New Object() {"&Description:", txtDescription}}
            Me.Controls.Add(New Label With {.Text = CStr(pair(0)), .Location = New Point(12, y + 3), .AutoSize = True})
            CType(pair(1), TextBox).SetBounds(130, y, 218, 20)
            Me.Controls.Add(CType(pair(1), TextBox))
            y += 28
        Next
        cmdOK.SetBounds(192, 136, 75, 25) : cmdCancel.SetBounds(273, 136, 75, 25)
        Me.Controls.AddRange(New Control() {cmdOK, cmdCancel})
        ' Enter triggers cmdOK and Esc triggers cmdCancel.
        Me.AcceptButton = cmdOK : Me.CancelButton = cmdCancel
    End Sub

    ''' <summary>
    ''' A blank user name is rejected first, then mismatched passwords. Each failed check keeps the
    ''' dialog open and moves focus to the field at fault.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If Trim(txtUserName.Text) = "" Then
            MessageBox.Show("Enter the user name (Domain\User).", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtUserName.Focus()
            Exit Sub
        End If
        ' The comparison is exact and untrimmed, so two empty boxes match and an empty password is
        ' accepted.
        If txtPassword.Text <> txtConfirmPassword.Text Then
            MessageBox.Show("The passwords do not match. Type the same password in both boxes.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtConfirmPassword.Focus()
            Exit Sub
        End If
        ' When the form is shown with ShowDialog, setting DialogResult closes it.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
