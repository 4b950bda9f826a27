Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class AccountSelectionForm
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
	Public WithEvents Frame11 As System.Windows.Forms.GroupBox
	Public WithEvents cmdRefresh As System.Windows.Forms.Button
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents Frame10 As System.Windows.Forms.GroupBox
	Public WithEvents cmdPreview As System.Windows.Forms.Button
	Public WithEvents cmdExport As System.Windows.Forms.Button
	Public WithEvents ImgListTvw As System.Windows.Forms.ImageList
	Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
	Public WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
	Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
	Public WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
	Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
	Public WithEvents cmdAddFolder As System.Windows.Forms.Button
	Public WithEvents lvwFolders As System.Windows.Forms.ListView
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents frFolders As System.Windows.Forms.Panel
	Public WithEvents txtCurrentlyProcessedFolderName As System.Windows.Forms.TextBox
	Public WithEvents txtStatus As System.Windows.Forms.TextBox
	Public WithEvents lblStatus As System.Windows.Forms.Label
	Public WithEvents frStatus As System.Windows.Forms.Panel
	Public WithEvents frSettings As System.Windows.Forms.Panel
	Public WithEvents tvwInput As System.Windows.Forms.TreeView
	Public WithEvents txtTitle As System.Windows.Forms.TextBox
	Public WithEvents lblTitle As System.Windows.Forms.Label
	Public WithEvents frInput As System.Windows.Forms.Panel
	Public WithEvents cmdRemove As System.Windows.Forms.Button
	Public WithEvents Frame2 As System.Windows.Forms.Panel
	Public WithEvents txtDomName As System.Windows.Forms.TextBox
	Public WithEvents optDom0 As System.Windows.Forms.RadioButton
	Public WithEvents optDom1 As System.Windows.Forms.RadioButton
	Public WithEvents lblName As System.Windows.Forms.Label
	Public WithEvents Frame_2 As System.Windows.Forms.GroupBox
	Public WithEvents txtAcctName As System.Windows.Forms.TextBox
	Public WithEvents optAcctType2 As System.Windows.Forms.RadioButton
    Friend WithEvents Grd1 As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
#End Region
    Private Const ModuleName As String = "NTFSAUDITOR-Main-BuiltinReportWizard"
    Private _reportTitle As String
    Private _reportFileName As String
    Private _reportDomain As String
    Private Const DomainSelectionTip As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    Private _lastStep As Short
    Private _currentStep As Short
    Private _pendingInit As Boolean
    Private _navigatingWithKeys As Boolean
    Private _checkedItemCount As Short
    Private _checkedDomainCount As Short
    Private _checkedNodeCount As Short
    Private _selectedDomainCount As Short
    Private _savedSelectedDomainCount As Short
    Private _accountCount As Short
    Private _savedSelectedServerCount As Short
    Private _isOnlyDomainReport As Boolean
    Private _stateFlag As Boolean
    Private _collectSubFolders As Boolean
    Private Const SharesKey As String = "shares"
    Private Const DomainControllerKey As String = "dc"
    Private Const DefaultIndex As Short = 1
    Private Const ServerSelectionTip As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    Private _folderItems As Collection
    Private _lastSelectedName As String
    Private _objectType As ReportConstants.ObjectType
    Private _hideIdenticalDefault As Boolean
    Private _currentServer As String
    Private _currentFolder As String
    Private _currentAccount As String
    Private _currentShare As String
End Class
End Namespace
