Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Public WithEvents optAcctType1 As System.Windows.Forms.RadioButton
    Public WithEvents optAcctType0 As System.Windows.Forms.RadioButton
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents cmdAdd As System.Windows.Forms.Button
    Public WithEvents tvwAccounts As System.Windows.Forms.TreeView
    Public WithEvents frGroupsList As System.Windows.Forms.Panel
    Public WithEvents optDomServers0 As System.Windows.Forms.RadioButton
    Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents optDomServers2 As System.Windows.Forms.RadioButton
    Public WithEvents optDomServers1 As System.Windows.Forms.RadioButton
    Public WithEvents tvwDomServers As System.Windows.Forms.TreeView
    Public WithEvents lblReportTip As System.Windows.Forms.Label
    Public WithEvents frServer As System.Windows.Forms.Panel
    Public WithEvents lblText As System.Windows.Forms.Label
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents tvwCriteria1 As System.Windows.Forms.TreeView
    Public WithEvents frCriteria1 As System.Windows.Forms.GroupBox
    Public WithEvents optInput2 As System.Windows.Forms.RadioButton
    Public WithEvents optInput1 As System.Windows.Forms.RadioButton
    Public WithEvents txtInput As System.Windows.Forms.TextBox
    Public WithEvents cboInput As System.Windows.Forms.ComboBox
    Public WithEvents optInput0 As System.Windows.Forms.RadioButton
    Public WithEvents tvwCriteria2 As System.Windows.Forms.TreeView
    Public WithEvents lblInput As System.Windows.Forms.Label
    Public WithEvents frCriteria2 As System.Windows.Forms.GroupBox
    Public WithEvents frCriteria As System.Windows.Forms.Panel
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Public WithEvents tvwSelected As System.Windows.Forms.TreeView
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents lblUserSelection As System.Windows.Forms.Label
    Public WithEvents frUserListServerSelection As System.Windows.Forms.Panel
    Public WithEvents tvwSharedFolderListServers As System.Windows.Forms.TreeView
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents lblShareSelection As System.Windows.Forms.Label
    Public WithEvents frShareListServerSelection As System.Windows.Forms.Panel
    Public WithEvents cmdRemoveAccntFromList As System.Windows.Forms.Button
    Public WithEvents cmdAddAccntToList As System.Windows.Forms.Button
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents lvwAccountsList As System.Windows.Forms.ListView
    Public WithEvents cmdShowAccounts As System.Windows.Forms.Button
    Public WithEvents chkUser As System.Windows.Forms.CheckBox
    Public WithEvents chkLocalGroup As System.Windows.Forms.CheckBox
    Public WithEvents chkGlobalGroup As System.Windows.Forms.CheckBox
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Frame12 As System.Windows.Forms.GroupBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents frSelectAccounts As System.Windows.Forms.Panel
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblDescription As System.Windows.Forms.Label
#End Region 
End Class
End Namespace
