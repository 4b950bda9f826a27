Namespace ReportScheduling
''' <summary>
''' Helpers the program calls as DatabaseHelper.X that stand in 004 as members of the
''' DomainTreeForm form: the host-input options of a report, scan-profile type and credentials
''' are Shared there (called on the type); the tree helpers (check images, domain/share trees)
''' are instance members and run on one DomainTreeForm instance, made when first needed - what
''' the form's default instance was in the original.
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>
    ''' Shared by every instance-member helper below; it stays Nothing until one of them first needs
    ''' the form, and the Shared-member forwards never touch it.
    ''' </summary>
    Private mDomainTreeHelpers As DomainTreeForms.DomainTreeForm

    ''' <summary>The DomainTreeForm instance the helpers below run on (never shown).</summary>
    Private ReadOnly Property DomainTreeHelpers() As DomainTreeForms.DomainTreeForm
        Get
            ' A disposed instance is replaced as well as a missing one. Any state held by the
            ' earlier form, such as images or nodes it tracked, does not carry over to later
            ' calls.
            If mDomainTreeHelpers Is Nothing OrElse mDomainTreeHelpers.IsDisposed Then
                mDomainTreeHelpers = New DomainTreeForms.DomainTreeForm()
            End If
            ' Later callers get this same instance until it is disposed, so tree helpers called in
            ' sequence work on one form object.
            Return mDomainTreeHelpers
        End Get
    End Property

    ''' <summary>
    ''' Calls the Shared member on the form type, so no form instance is created and
    ''' DomainTreeHelpers is not touched. The Short result is returned unchanged.
    ''' </summary>
    Public Function GetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum) As Short
        Return DomainTreeForms.DomainTreeForm.GetReportHostInputOption(strReportName, strTaskName, blnFromSchedule, strProfileName, ProfileType)
    End Function

    ''' <summary>
    ''' Every argument is declared ByRef here and handed straight on, so this wrapper does nothing
    ''' to the values on its way through.
    ''' </summary>
    Public Sub SaveReportHostInputOption(ByRef strReportName As String, ByRef strTaskName As String, ByRef blnFromSchedule As Boolean, ByRef ReportHostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)
        DomainTreeForms.DomainTreeForm.SaveReportHostInputOption(strReportName, strTaskName, blnFromSchedule, ReportHostInputOption, strProfileName, ScanProfileType)
    End Sub

    Public Sub SetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByVal HostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)
        DomainTreeForms.DomainTreeForm.SetReportHostInputOption(strReportName, strTaskName, blnFromSchedule, HostInputOption, strProfileName, ProfileType)
    End Sub

    ''' <summary>
    ''' The Boolean comes back exactly as the form type's Shared member returns it.
    ''' </summary>
    Public Function GetScanProfileType(ByVal strProfileName As String, ByRef ProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum) As Boolean
        Return DomainTreeForms.DomainTreeForm.GetScanProfileType(strProfileName, ProfileType)
    End Function

    Public Sub LoadSelectedScanProfile(ByVal strProfileName As String, ByRef ScanProfilesComboBox As System.Windows.Forms.ComboBox)
        DomainTreeForms.DomainTreeForm.LoadSelectedScanProfile(strProfileName, ScanProfilesComboBox)
    End Sub

    Public Sub SetParentNodeChkImage(ByRef ANode As System.Windows.Forms.TreeNode)
        ' This is an instance member, so the call goes through DomainTreeHelpers. The first such
        ' call creates the form.
        DomainTreeHelpers.SetParentNodeChkImage(ANode)
    End Sub

    ''' <summary>
    ''' Window handle and domain name are forwarded as given; this wrapper neither checks nor
    ''' converts them.
    ''' </summary>
    Public Function GetComputerDomainNameUserNamePasswordList(ByVal ServerName As String, ByVal Handle As Integer, ByVal strDomainName As String) As NTFSAuditorCommon.DomainUserNameandPasswordInfo
        Return DomainTreeForms.DomainTreeForm.GetComputerDomainNameUserNamePasswordList(ServerName, Handle, strDomainName)
    End Function

    Public Function IsAnySharedFolderSelectedInTreeview(ByVal objListView As System.Windows.Forms.TreeView) As Boolean
        Return DomainTreeForms.DomainTreeForm.IsAnySharedFolderSelectedInTreeview(objListView)
    End Function

    ''' <summary>
    ''' When the caller omits them, the defaults declared here are applied before forwarding: with
    ''' root True, image key "computers" and not forced.
    ''' </summary>
    Public Sub FillTreeWithDomainsEXWithSeperator(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
    End Sub

    ''' <summary>
    ''' When the caller omits them, these defaults are applied: selected picture True, image
    ''' "greencomputer", domain name "" and with root True.
    ''' </summary>
    Public Sub FillTreeWithComputersEXForShares(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        DomainTreeHelpers.FillTreeWithComputersEXForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
    End Sub
End Module
End Namespace
