Namespace ReportScheduling
''' <summary>
''' Run-as password of a scheduled task (Power Export / Archive wizards). OK stores the password
''' in m_TaskPWD.m_strPassword when both boxes match; Cancel leaves "." there, which the wizards
''' read as "not set".
''' </summary>
Friend Class frmPassword
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by the wizard before ShowDialog. When it is Nothing, OK and Cancel only close the
    ''' dialog.
    ''' </summary>
    Public m_TaskPWD As ScheduledTaskSettings
    Friend WithEvents txtPassword As New TextBox With {.UseSystemPasswordChar = True}
    Friend WithEvents txtConfirm As New TextBox With {.UseSystemPasswordChar = True}
    Friend WithEvents cmdOK As New Button With {.Text = "&OK"}
    Friend WithEvents cmdCancel As New Button With {.Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmPassword"
        Me.Text = "Set Password"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.ClientSize = New Size(300, 110)
        Me.Controls.Add(New Label With {.Text = "&Password:", .Location = New Point(12, 15), .AutoSize = True})
        Me.Controls.Add(New Label With {.Text = "C&onfirm password:", .Location = New Point(12, 45), .AutoSize = True})
        txtPassword.SetBounds(120, 12, 168, 20) : txtConfirm.SetBounds(120, 42, 168, 20)
        cmdOK.SetBounds(132, 76, 75, 25) : cmdCancel.SetBounds(213, 76, 75, 25)
        Me.Controls.AddRange(New Control() {txtPassword, txtConfirm, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK : Me.CancelButton = cmdCancel
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Matching is the only check, so two empty boxes pass and store an empty password.
        If txtPassword.Text <> txtConfirm.Text Then
            MessageBox.Show("The passwords do not match. Type the same password in both boxes.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Focus moves to the confirmation box and the dialog stays open for another try.
            txtConfirm.Focus()
            Exit Sub
        End If
        If m_TaskPWD IsNot Nothing Then m_TaskPWD.m_strPassword = txtPassword.Text
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        ' The button's DialogResult closes the dialog after this handler runs. Esc reaches this
        ' handler too, since the button is the form's CancelButton.
        If m_TaskPWD IsNot Nothing Then m_TaskPWD.m_strPassword = "."
    End Sub
End Class
End Namespace
