Namespace DomainTreeForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DomainTreeForm
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not _components Is Nothing Then
				_components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private _components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdEditProfile As System.Windows.Forms.Button
	Public WithEvents optScanOption1 As System.Windows.Forms.RadioButton
	Public WithEvents cboScanProfiles As System.Windows.Forms.ComboBox
	Public WithEvents cmdNewProfile As System.Windows.Forms.Button
	Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
	Public WithEvents optScanOption0 As System.Windows.Forms.RadioButton
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents cmdApplyTo As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents FraSeparator As System.Windows.Forms.GroupBox
	Public WithEvents tvwSelected As System.Windows.Forms.TreeView
	Public WithEvents tvwApplyToReports As System.Windows.Forms.TreeView
	Public WithEvents lblDescription As System.Windows.Forms.Label
	Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
#End Region

	Private Const _helpKeyName As String = "NTFSAUDITOR-Main-frmEnterpriseWithShare"
	Private Const _applyToHelpText As String = "Select one or more domains. Click on the Apply To button in order to apply the same list of domains for all the selected Reports."
	Private Const _scanHelpText As String = "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
	Private Const _serverHelpText As String = "Select a server to view available users and groups."
	Private Const ShareSelectionDescription As String = "View and select Shares and Folders available from computers displayed below."
	Private _activated As Boolean
	Private _ignoreNodeClick As Boolean
	Private _nodeExpanded As Boolean
	Private _nodeCollapsed As Boolean
	Private _hasSelection As Boolean
	Private _checkedNodeCount As Short
	Private _domainChecked As Boolean
	Private _hostChecked As Boolean
	Public gobjReportInfo As NTFSAuditorCommon.SearchInfo
	Private _allowDomainSelection As Boolean
	Private _isProfileChanged As Boolean
	Private _hostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum
	Private _scanProfileName As String
	Private _scanProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum
	Public colSharedFoldersInfo As Microsoft.VisualBasic.Collection
	Private _isSharesLoaded As Boolean = False
	Private _searchInfo As New NTFSAuditorCommon.SearchInfo()
	Private _selectedDomain As String = String.Empty
	Private _selectedServer As String = String.Empty
	Private _isFormClosing As Boolean = False
	Private _currentShareInfo As NTFSAuditorCommon.SharedFolderInfo
	Private _sharesListView As System.Windows.Forms.ListView
	Private Shared _dataHandler As New NTFSAuditorManager.DataHandler()
End Class
End Namespace
