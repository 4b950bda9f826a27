' Declares part of a Windows Forms wizard form: WithEvents control fields, hint and key constants,
' and private step, selection and count fields that hold wizard state. The only behaviour here is
' Dispose, which releases the component container before handing off to the base form's own
' disposal.
Namespace NTFSAUDITOR
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for designer-created components; Dispose releases it only on the explicit disposal
    ''' path, and only when it has been created.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    FRIEND WITHEVENTS Sep1 AS SYSTEM.WINDOWS.FORMS.TABLELAYOUTPANEL
    FRIEND WITHEVENTS Sep2 AS SYSTEM.WINDOWS.FORMS.TABLELAYOUTPANEL
    FRIEND WITHEVENTS cboProfilelist As System.Windows.Forms.ComboBox
    FRIEND WITHEVENTS editprofile As System.Windows.Forms.Button
    FRIEND WITHEVENTS newprofile As System.Windows.Forms.Button
    FRIEND WITHEVENTS ToolTip1 As System.Windows.Forms.ToolTip
    FRIEND WITHEVENTS tsAdDomain As SYSTEM.WINDOWS.FORMS.BUTTON
    FRIEND WITHEVENTS cmdInfo As SYSTEM.WINDOWS.FORMS.BUTTON
    FRIEND WITHEVENTS info As SYSTEM.WINDOWS.FORMS.TOOLTIP

#Region "           Module level variables declaration"

    ''' <summary>
    ''' Constants with no As clause take the type of their literal, so these keys and hints are
    ''' String, while InitialStep is explicitly Short.
    ''' </summary>
    Private Const ViewKey = "NTFSAUDITOR-Main-frmBRWizard"

    '********************START Variable for fraServer************************
    Private Const SharesKey = "shares"
    Private Const DcKey = "dc"
    Private Const InitialStep As Short = 1

    Private Const ServerSelectionHint = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    Private _serverFilter As String
    Private _domainFilter As String
    Private _accountFilter As String

    Private Const DomainScopeHint = "You can either generate the report across domains by selecting All Domains or for a specific domain"

    '********************END Variable for fraServer**************************

    Private _totalSteps As Short
    Private _currentStep As Short
    Private _isInitialized As Boolean
    Private _isDirty As Boolean
    Private _domainSelectionIndex As Short
    Private _checkedCriteria1Count As Short
    Private _accountTypeIndex As Short
    Private _checkedServerCount As Short
    Private _reportIndex As Short
    Private _checkedNodeTotal As Short
    Private _profileIndex As Short
    Private _includeDomainServers As Boolean
    Private _isDomainSelected As Boolean
    Private _isAccountSelected As Boolean
    Private _items As Collection
    Private _previousReportKey As String
    Private _reportOptions As NTFSAuditorCommon.mVariables.ObjectTypeEnum
    Private _isReportReady As Boolean
    Private _reportName As String
    Private _inputText As String
    Private _domainName As String
    Private _accountName As String
    Private _isInfoVisible As Boolean
    Private _reportSelection As BuiltinReportSelectionInfo

#End Region

    ''' <summary>
    ''' Marks the method so the debugger steps over it by default.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False the call comes from the finalizer, so managed objects are
            ' left alone; AndAlso keeps a Nothing container from being dereferenced.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form is disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
