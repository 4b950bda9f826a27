' Declares the state of a multi-step Windows Forms wizard that schedules report exports: its
' controls, the per-step title suffixes and instruction texts, the step-index constants, and the
' flags that track navigation, validation, loading and edit mode. Controls are declared WithEvents
' so that handler methods using Handles clauses receive their events. The constructor builds the
' controls through InitializeComponent before anything else can use them. Dispose releases the
' designer component container and then hands off to the base form.
Namespace ReportScheduling
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Unlike the controls below, this tooltip is not declared WithEvents, so no Handles clause can
    ''' attach to its events.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' WithEvents fields rebind their handlers automatically whenever a new control instance is
    ''' assigned, so reassigning one keeps its Handles methods attached.
    ''' </summary>
    Public WithEvents cboReports As System.Windows.Forms.ComboBox
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents FraBottomsep As System.Windows.Forms.GroupBox
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdBack As System.Windows.Forms.Button
    Public WithEvents cmdNext As System.Windows.Forms.Button
    ''' <summary>
    ''' These column and option fields are Friend, so they are visible only inside this assembly,
    ''' while the earlier controls are Public.
    ''' </summary>
    Friend WithEvents DomainGridColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DomainGridColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerGridColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerGridColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryGridColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryGridColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents optSelectScanProfile As System.Windows.Forms.RadioButton
    Friend WithEvents optSelectServer As System.Windows.Forms.RadioButton
    Friend WithEvents cboSavedProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdEditProfile As System.Windows.Forms.Button
    Friend WithEvents cmdNewProfile As System.Windows.Forms.Button
    Friend WithEvents cmdDomainList2 As System.Windows.Forms.Button
    Friend WithEvents txtUsersListServerName As System.Windows.Forms.TextBox
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    Friend WithEvents txttoaddress As System.Windows.Forms.RichTextBox
    Friend WithEvents cmdAdditionalSettings As System.Windows.Forms.Button
    Friend WithEvents cmdcheckname As System.Windows.Forms.Button
    Friend WithEvents chkcompress As System.Windows.Forms.CheckBox
    Friend WithEvents cbofileformat As System.Windows.Forms.ComboBox
    Friend WithEvents lblexportformat As System.Windows.Forms.Label
    Friend WithEvents lbltoaddress As System.Windows.Forms.Label
    Friend WithEvents chkemail As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Identifier string for this form, kept as a constant so every use shares one spelling.
    ''' </summary>
    Private Const _archiveExportFormId As String = "NTFSAUDITOR-Main-frmArchiveExport"
    Private Const _domainsCaption As String = "Domains"
    Private Const _serversReportsCaption As String = "Servers Reports"
    ''' <summary>
    ''' The title suffixes from here down begin with a colon and a space, so each reads as a
    ''' continuation of whatever caption text precedes it.
    ''' </summary>
    Private Const ReportTypePrompt As String = "Select the type of report you want to schedule."
    Private Const ReportSelectionTitle As String = ": Report Selection"
    Private Const _domainSelectionTitleSuffix As String = ": Domain Selection"
    Private Const _serverSelectionTitleSuffix As String = ": Server Selection"
    Private Const _criteriaTitleSuffix As String = ": Report Criteria (Optional)"
    Private Const _deliveryTitleSuffix As String = ": Delivery Options"
    Private Const _scheduleTitleSuffix As String = ": Schedule Settings"
    Private Const _summaryTitleSuffix As String = ": Summary"

    'Permissions report
    Private Const _userGroupTitleSuffix As String = ": User/Group Selection"
    Private Const _folderTitleSuffix As String = ": Shared Folder Selection"


    Private Const _selectCategoryHint As String = "Select report category"
    Private Const _categoryNoteText As String = "Note: The reports have been categorized based on the steps that the wizard follows for certain reports. Reports for which the steps are similar have been grouped together."
    Private Const _selectReportsHint As String = "Select the desired report(s) using the checkboxes given below."
    Private Const _selectReportHint As String = "Select the desired report to proceed."
    Private Const _domainInstructionsText As String = "For each of the following reports, please select the list of domains for which you would like to generate the report. Double-click on a Report or click Add Domains. The report for each of the selected domains will be exported as a separate file."
    Private Const _serverInstructionsText As String = "For each of the following reports, please select the list of servers for which you would like to generate the report. Double-click on a Report or click Add Servers. The report for each of the selected servers will be exported as a separate file."
    Private Const _criteriaInstructionsText As String = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
    ''' <summary>
    ''' The literal is split across lines with the &amp; and _ continuation, and the doubled quotes
    ''' produce literal quote marks around the yyyy-mm-dd hh.mm.ss folder-name pattern.
    ''' </summary>
    Private Const _deliveryInstructionsText As String = " Select the report delivery options. You can Export the reports using the options below. In case of export " & _
    "option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the " & _
    "task name folder."
    Private Const _scheduleInstructionsText As String = "Enter a unique task name and specify its schedule settings. "
    Private Const FinishPrompt As String = "Click Finish to save the task details."
    Private Const SelectServerPrompt As String = "Select a server to view available users and groups. Click Select Server."
    Private Const _userInstructionsText As String = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."
    Private Const SharedFolderPrompt As String = "Click Add From and then select servers for which you would like to enumerate the list of available shares for selection. Click Import to import a list of UNC folder paths from a text file. You may also enter the UNC path of a folder and Click Add to add it to the list for selection. Select the shares from the enumerated list using the checkboxes. Click Edit Folder Options to modify the default properties for scanning each Folder."

    ''' <summary>
    ''' ControlChars.CrLf breaks this message into two lines, with the Next prompt on the second.
    ''' </summary>
    Private Const EditRestrictionMessage As String = "You cannot change the scheduled report for 'Permissions Reports' category during edit operation." & ControlChars.CrLf & _
                                                    "Click Next to proceed."
    Private Const SingleReportMessage As String = "Only one report may be selected in this category."
    Private Const _multiReportText As String = "More than one report may be selected in this category."

    ''' <summary>
    ''' Public, so code outside this class can assign or read the task object directly.
    ''' </summary>
    Public gTaskSettings As ScheduledTask
    ''' <summary>
    ''' Holds schedule settings separately from the public task object above.
    ''' </summary>
    Private _scheduleInfo As ScheduledTaskSettings

    Private _isProcessing As Boolean
    Private _exportSettingsShown As Boolean

    Private _defaultPrinter As String
    ''' <summary>
    ''' Starts as "Archive" until something assigns another export format.
    ''' </summary>
    Private _exportFormat As String = "Archive"

    ''' <summary>
    ''' The welcome and delivery constants both equal 6, and the export and criteria constants both
    ''' equal 7, so a comparison against either name of a pair matches the same step number.
    ''' </summary>
    Private Const _welcomeStepIndex As Short = 6
    Private Const _exportStepIndex As Short = 7

    Private Const _criteriaStepIndex As Short = 7
    Private Const _deliveryStepIndex As Short = 6

    ''' <summary>
    ''' Lowest of the fixed step constants declared here.
    ''' </summary>
    Private Const _reportTypeStepIndex As Short = 4

    'Selection mode
    Private Const FullScanLabel As String = "[Full Scan]"
    Private Const RestrictedScanLabel As String = "[Restricted Scan]"

#Region " Private Members "
    ''' <summary>
    ''' A VB Collection uses 1-based indexing and stays Nothing until assigned, so code that reads
    ''' this cache must create it first.
    ''' </summary>
    Private _criteriaCache As Collection
    ''' <summary>
    ''' Both export-settings objects are created as field initializers, giving two independent
    ''' instances as soon as the form is constructed.
    ''' </summary>
    Private _currentReport As New ReportExportSettings()
    Private _exportOptions As New ReportExportSettings()

    ''' <summary>
    ''' Every Short counter below starts at 0 until the wizard logic sets it.
    ''' </summary>
    Private _currentStepIndex As Short
    Private _isNavigating As Boolean
    Private _isLoading As Boolean

    Private _totalSteps As Short
    Private _currentStep As Short
    Private _firstStepIndex As Short
    Private _stepCounter As Short
    Private _minStepIndex As Short
    Private _maxStepIndex As Short
    Private _scheduleStepIndex As Short
    Private _checkedReportCount As Short

    ''' <summary>
    ''' These flags all start False, so validity, edit mode and refresh state must be set explicitly
    ''' before they read True.
    ''' </summary>
    Private _isStandardReport As Boolean
    Private _isExportValid As Boolean
    Private _categoryLocked As Boolean
    Private _exportServerReports As Boolean
    Private _isCriteriaValid As Boolean
    Private _isDeliveryValid As Boolean
    Private _hasRefreshed As Boolean
    Private _isDomainReport As Boolean
    Private _isEditMode As Boolean

    ''' <summary>
    ''' Same category name that appears in the edit-restriction message, so the two texts stay
    ''' consistent.
    ''' </summary>
    Private Const _permissionsReportsCategory As String = "Permissions Reports"

    Private _cellActionsEnabled As Boolean
    Private _compactReportMode As Boolean
    Private _actionsEnabled As Boolean

    ''' <summary>
    ''' A second Collection cache, also Nothing until assigned.
    ''' </summary>
    Private _folderCache As Collection

    Private _isTaskNameValid As Boolean
    Private _folderListInitialized As Boolean
    Private _isExportChanged As Boolean

    ''' <summary>
    ''' The mail settings form is created by a field initializer, which runs before the constructor
    ''' body, so it exists before InitializeComponent is called.
    ''' </summary>
    Private _mailSettingsForm As New NTFSAUDITOR.frmAdditionalMailSettings()
    ''' <summary>
    ''' Typed by the shared enumeration from the common library.
    ''' </summary>
    Private _mailOptions As NTFSAuditorCommon.mVariables.ObjectTypeEnum
    Private _importFilePath As String
    Private _finishPending As Boolean
    Private _isClosing As Boolean
    ''' <summary>
    ''' Holds the category name currently chosen, which can be compared against the
    ''' permissions-reports constant.
    ''' </summary>
    Private _currentReportCategory As String
#End Region

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this constructor instead of into it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Marked so the debugger steps over it like the constructor.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' AndAlso short-circuits, so the container is disposed only on an explicit Dispose call
        ' and only when it exists; the finalizer path passes False and skips it.
        If Disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        ' Runs on both paths so the base form always releases its own resources.
        MyBase.Dispose(Disposing)
    End Sub

End Class
End Namespace
