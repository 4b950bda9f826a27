' Shows a sample picture for the kind of imported scan profile. SetInfo stores the profile type
' and the Load handler reads it, so SetInfo must be called before the form loads. Pressing Escape
' closes the form.
Namespace DomainTreeForms
Friend Class SampleForm
    Private Const SAMPLE_COMPUTER_LIST As String = "Sample - Computer List"
    Private Const SAMPLE_IP_ADDRESS_LIST As String = "Sample - IP Address List"
    Private mtypProfileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum

    Public Sub SetInfo(ByVal profileType As NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum)
        Me.mtypProfileType = profileType
    End Sub
    Private Sub frmSampleScreen_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub frmSampleScreen_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Me.Text = "Sample"

        ' All three items start hidden, so at most one becomes visible. For spTypeUnknown nothing
        ' is shown and the title stays "Sample".
        imgComputerList.Visible = False
        imgIPAddressList.Visible = False
        lblText.Visible = False

        If Me.mtypProfileType <> NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeUnknown Then
            Select Case Me.mtypProfileType
                Case NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList
                    Me.Text = SAMPLE_COMPUTER_LIST
                    imgComputerList.Visible = True
                Case NTFSAuditorDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList
                    Me.Text = SAMPLE_IP_ADDRESS_LIST
                    imgIPAddressList.Visible = True
                ' Any other profile type that is not unknown shows the text label instead of a
                ' picture.
                Case Else
                    lblText.Visible = True
            End Select
        Else
        End If
    End Sub
End Class
End Namespace
