Imports System.Windows.Forms
Imports Activation

''' <summary>Part 008: the licence checks stay in force over the always-refusing licence stand-in.</summary>
Public Class ActivationTests

    <Fact>
    Public Sub UnlicensedCopyIsNotLicensed()
        Dim manager As New LicenseManager
        manager.ProductCode = "NTFSSecurityAuditor"
        manager.ProductVersion = "2.0"
        Assert.Equal(LicenseManager.LicenseKind.None, manager.CheckLicense("NTFS Security Auditor", "NTFSSecurityAuditor", 1))
        Assert.False(manager.IsLicensed)
    End Sub

    <Fact>
    Public Sub LicenseKeyTypedInTheActivationDialogIsRefused()
        Dim manager As New LicenseManager
        manager.ProductCode = "NTFSSecurityAuditor"
        manager.ProductVersion = "2.0"
        Dim submitted As DialogResult = DialogResult.None
        ' ConfigureLicense shows the activation dialog modally and blocks this thread. This
        ' Windows Forms timer's ticks still arrive through the dialog's message loop, so the timer
        ' fills in the key and presses OK from inside it.
        Dim typeKey As New Timer With {.Interval = 200}
        ' After ten seconds without the dialog, the timer stops and closes every open form, so a
        ' dialog that never appears ends the modal wait instead of hanging the test.
        Dim giveUp As Date = Now.AddSeconds(10)
        AddHandler typeKey.Tick,
            Sub()
                If Now > giveUp Then
                    typeKey.Stop()
                    ' The forms are copied to a list first because closing a form removes it from
                    ' OpenForms during the loop.
                    For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        form.Close()
                    Next
                End If
                For Each form As Form In Application.OpenForms
                    If form.Name = "frmPassword" AndAlso form.Visible Then
                        typeKey.Stop()
                        form.Controls.Find("txtFirst", True)(0).Text = "ABCD-EFGH-IJKL-MNOP"
                        CType(form.Controls.Find("cmdOk", True)(0), Button).PerformClick()
                        ' The result is read here, right after the click, while the dialog still
                        ' exists, so it can be checked once ConfigureLicense has returned.
                        submitted = form.DialogResult
                        Exit For
                    End If
                Next
            End Sub
        typeKey.Start()
        Assert.Equal(LicenseManager.LicenseKind.None, manager.ConfigureLicense())
        Assert.Equal(DialogResult.Cancel, submitted)
        Assert.False(manager.IsLicensed)
    End Sub

End Class
