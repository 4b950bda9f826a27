Namespace NTFSAUDITOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Sep2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents pnlPermissions As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAllow As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeny As System.Windows.Forms.CheckBox
    Friend WithEvents chkExactPerms As System.Windows.Forms.CheckBox
    Friend WithEvents pnlReportName As System.Windows.Forms.Panel
    Friend WithEvents txtReportDecription As System.Windows.Forms.TextBox
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents trvAdvancedPermissions As System.Windows.Forms.TreeView
    Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdUserAcctInfo As System.Windows.Forms.Button
    Friend WithEvents cmdAdUserAccounts As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents cmdLoadLocalAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents trvBasicPermissions As System.Windows.Forms.TreeView
    Friend WithEvents optAdvPermission As System.Windows.Forms.RadioButton
    Friend WithEvents optBasicPermission As System.Windows.Forms.RadioButton
    Friend WithEvents optShowExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents optShowInherited As System.Windows.Forms.RadioButton
    Friend WithEvents optShowBoth As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents pnlDACLPermissions As System.Windows.Forms.Panel
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents pnlSACL As System.Windows.Forms.Panel
    Friend WithEvents chkShowExactSACL As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents grpAuditType As System.Windows.Forms.GroupBox
    Friend WithEvents optSaclExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents optSaclInherit As System.Windows.Forms.RadioButton
    Friend WithEvents optSaclShowBoth As System.Windows.Forms.RadioButton
    Friend WithEvents chkSuccess As System.Windows.Forms.CheckBox
    Friend WithEvents chkFailure As System.Windows.Forms.CheckBox
    Friend WithEvents grpPermissions As System.Windows.Forms.GroupBox
    Friend WithEvents trvAuditPermissions As System.Windows.Forms.TreeView
    Friend WithEvents chkAll As System.Windows.Forms.CheckBox

    Private Const FormKey As String = "NTFSAUDITOR-Main-frmPowerSearchWizard"
    Private Const DomainScopeHint As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    Private _maxStep As Short
    Private _currentPage As Short
    Private _isInitialized As Boolean
    Private _isLoaded As Boolean
    Private _selectedServerCount As Short
    Private _selectedAccountCount As Short
    Private _selectedFolderCount As Short
    Private _folderCount As Short
    Private _accountCount As Short
    Private _auditCount As Short
    Private _scanDepth As Short
    Private _isScanning As Boolean
    Private _isCancelled As Boolean
    Private _isReportReady As Boolean
    Private _isDomainMode As Boolean
    Private Const SharesCategory As String = "shares"
    Private Const DomainControllerTag As String = "dc"
    Private Const DefaultMode As Short = 1
    Private Const ServerSelectionHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    Private _sharedFolders As Collection
    Private _currentServer As String
    Private _reportState As NTFSAuditorCommon.mVariables.ObjectTypeEnum
    Private _isDialogVisible As Boolean
    Private _currentDomain As String
    Private _reportFolderPath As String
    Private _reportDirectory As String
    Private _reportFileName As String
    Private _actionPaneInput As Boolean
    Private _isExportRequested As Boolean
    Private _reportSelection As BuiltinReportSelectionInfo
    Private _isSearchEnabled As Boolean
    Private _aceOptionValue As String
End Class
End Namespace
