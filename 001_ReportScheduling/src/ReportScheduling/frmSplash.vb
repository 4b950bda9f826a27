Imports NTFSAuditorCommon.mGlob

Namespace ReportScheduling
Friend Class frmSplash
    Inherits System.Windows.Forms.Form

    Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sLicense As String
        sLicense = ""
        lblProductName.Text = "NTFS Security Auditor"
        lblProductName.Text = "NTFS Security Auditor" + vbCrLf + "Version: 2.0"
        lblCopyright.Text = "Copyright © 2011 Pelvera Software Systems Private Limited. All Rights Reserved." + vbCrLf + "Email: support@pelvera.example   Web: www.pelvera.example"
        ' Any evaluation type not matched below leaves sLicense empty, so the license label is
        ' cleared.
        If gVssEvalType = VSSEvalType.VssEvalTypeFull Then
            ' The full type shows license text only when the display name is not empty; otherwise
            ' the label stays blank.
            If Not DatabaseHelper.ISEmpty(gstrLicenseDisplayName) Then
                sLicense = gstrLicenseDescription + vbCrLf + "(" + gstrLicenseDisplayName + ")"
            End If
        ElseIf gVssEvalType = VSSEvalType.VssEvalTypeCorporate Then
            ' The licensed (gold) release: customer name first. The evaluation types hold no beta release.
            sLicense = "This product is licensed to: " + vbCrLf + gstrCustomerName + vbCrLf + "(" + gstrLicenseDisplayName + ")" + vbCrLf + gstrLicenseDescription
        ElseIf gVssEvalType = VSSEvalType.VssEvalTypeFullFeature Then
            ' Unlike the corporate case, the description comes first, then the customer name and
            ' display name.
            sLicense = gstrLicenseDescription + vbCrLf + "This NFR version is licensed to: " + vbCrLf + gstrCustomerName + vbCrLf + "(" + gstrLicenseDisplayName + ")"
        ElseIf gVssEvalType = VSSEvalType.VssEvalTypeEval Then
            ' Unlike the full type, no empty check guards the display name here.
            sLicense = gstrLicenseDescription + vbCrLf + "(" + gstrLicenseDisplayName + ")"
        End If
        lblLicenseInfo.Text = sLicense
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so this closes the form only when called directly.
    ''' </summary>
    Private Sub cmdCancel_Click()
        Me.Close()
    End Sub

    Private Sub frSplash_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles frSplash.Enter
    End Sub
End Class
End Namespace
