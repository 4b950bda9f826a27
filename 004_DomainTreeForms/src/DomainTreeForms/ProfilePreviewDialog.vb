' The Preview of the scan profile manager (and ScanProfile.ShowPreview): the computers of one
' scan profile, domain by domain, in the preview grid of ReportHostsForm.
Namespace DomainTreeForms
Friend Class ProfilePreviewDialog
    Inherits ReportHostsForm

    Public ProfileObject As NTFSAuditorDomainScanner.ScanProfile
    Public ProfileName As String
    Public AppPath As String
    Public ErrorLogFileName As String

    Private Sub ProfilePreviewDialog_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Dim varDomainList As Object = Nothing
        Dim varDomainsRead As Object = 0
        Dim varComputerList As Object = Nothing
        Dim varComputersRead As Object = 0
        Dim lstComputers As New List(Of String)
        Me.Text = "Preview -" & Space(1) & ProfileName
        ' The profile's calls raise on failure; a domain without computers is left out.
        On Error Resume Next
        If ProfileObject.GetProfileDomainList(ProfileName, varDomainList, varDomainsRead) Then
            For intDomain As Integer = 0 To varDomainsRead - 1
                varComputersRead = 0
                If ProfileObject.GetProfileComputerList(ProfileName, varDomainList(intDomain), varComputerList, varComputersRead) Then
                    For intComputer As Integer = 0 To varComputersRead - 1
                        lstComputers.Add(varDomainList(intDomain) & vbTab & varComputerList(intComputer))
                    Next
                End If
            Next
        End If
        On Error GoTo 0
        Call LoadSelectedComputers(lstComputers, ProfileName)
    End Sub
End Class
End Namespace
