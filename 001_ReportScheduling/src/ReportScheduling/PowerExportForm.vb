' Holds the field and constructor half of a Windows Forms wizard that schedules report export
' tasks. It declares the wizard's controls, the prompt and title text shown at each step, and the
' per-step index values. It also declares the flags and collections that track progress, edit
' mode, delivery choices and selected paths. The designer-generated constructor builds the
' controls, and Dispose releases the component container. Every other member is only declared
' here, so the code that reads or changes this state lies outside this half of the class.
Imports Microsoft.Win32
Imports Pelvera.Office
Imports System.Data.SqlClient
Imports Pelvera.Office.Application.WindowsManagement
Imports Pelvera.Office.Application
Imports System.IO
Imports System.Security.Cryptography
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports Pelvera.ReportViewer.Manager

Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' WithEvents lets event handlers declared with Handles bind to these controls. Assigning a new
    ''' control to one of these fields moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents DomainGridColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DomainGridColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerGridColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerGridColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryGridColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryGridColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chkcompress As System.Windows.Forms.CheckBox
    Friend WithEvents cbofileformat As System.Windows.Forms.ComboBox
    Friend WithEvents lblexportformat As System.Windows.Forms.Label
    Friend WithEvents lbltoaddress As System.Windows.Forms.Label
    Friend WithEvents chkemail As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAdditionalSettings As System.Windows.Forms.Button
    Friend WithEvents cmdcheckname As System.Windows.Forms.Button
    ''' <summary>
    ''' The recipient field is a RichTextBox rather than a plain TextBox, so its text can carry
    ''' formatting.
    ''' </summary>
    Friend WithEvents txttoaddress As System.Windows.Forms.RichTextBox
    Friend WithEvents optSelectScanProfile As System.Windows.Forms.RadioButton
    Friend WithEvents optSelectServer As System.Windows.Forms.RadioButton
    Friend WithEvents cboSavedProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdEditProfile As System.Windows.Forms.Button
    Friend WithEvents cmdNewProfile As System.Windows.Forms.Button
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents chkUsethisEnum As System.Windows.Forms.CheckBox
    Friend WithEvents cmdInfoHelp As System.Windows.Forms.Button
    Friend WithEvents cmdSpecifyAccountName As System.Windows.Forms.Button
    Friend WithEvents AccountProfileNameLabel As System.Windows.Forms.Label
    Friend WithEvents cmdEditAccountProf As System.Windows.Forms.Button
    Friend WithEvents cmdNewAccountProf As System.Windows.Forms.Button
    Friend WithEvents cboSavedAccProfile As System.Windows.Forms.ComboBox
    Friend WithEvents optProfUserGroup As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' This is the second of three ToolTip components on the form, alongside ToolTip1 and info, and
    ''' each keeps its own set of tips.
    ''' </summary>
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents lblEvalInfo As System.Windows.Forms.Label
    Friend WithEvents cmdBrowseAccounts As System.Windows.Forms.Button
    Friend WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Friend WithEvents cmdAddDomain As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents cmdInfotip As System.Windows.Forms.Button
    Friend WithEvents DomainAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox

    Private Const MainFormKey As String = "NTFSAUDITOR-Main-frmPowerExport"

    'Codes for Treeview report selection window
    Private Const DomainsLabel As String = "Domains"
    Private Const ServersReportsLabel As String = "Servers Reports"

    ''' <summary>
    ''' Each title starts with a colon and a space, so it reads as a suffix when joined after other
    ''' text.
    ''' </summary>
    Private Const ReportSelectionPrompt As String = "Select the type of report you want to schedule."

    Private Const ReportSelectionTitle As String = ": Report Selection"
    Private Const DomainSelectionTitle As String = ": Domain Selection"
    Private Const ServerSelectionTitle As String = ": Server Selection"
    Private Const CriteriaTitle As String = ": Report Criteria (Optional)"
    Private Const DeliveryOptionsTitle As String = ": Delivery Options"
    Private Const ScheduleSettingsTitle As String = ": Schedule Settings"
    Private Const SummaryTitle As String = ": Summary"
    Private Const UserGroupSelectionTitle As String = ": User/Group Selection"
    Private Const SharedFolderSelectionTitle As String = ": Shared Folder Selection"

    Private Const ReportCategoryPrompt As String = "Select report category"

    ''' <summary>
    ''' The pieces joined with &amp; _ are all literals, so the whole note is still one compile-time
    ''' constant. The trailing space on each piece keeps the words apart.
    ''' </summary>
    Private Const CategoryNote As String = "Note: The reports have been categorized based on the steps " & _
    "that the wizard follows for certain reports. Reports for which the steps " & _
    "are similar have been grouped together."


    Private Const ReportCheckboxPrompt As String = "Select the desired report(s) using the checkboxes given below."

    Private Const ReportSelectPrompt As String = "Select the desired report to proceed."

    Private Const DomainPrompt As String = "For each of the following reports, select the list of domains " & _
    "for which you would like to generate the report. Double-click on a report or click Add Domains. " & _
    "The report for each of the selected domains will be exported as a separate file."

    Private Const ServerPrompt As String = "For each of the following reports, select the list of servers " & _
    "for which you would like to generate the report. Double-click on a report or click Add Servers. " & _
    "The report for each of the selected servers will be exported as a separate file."

    Private Const CriteriaPrompt As String = "You may specify a criteria for each of the following reports to " & _
     "filter data. Click Next to keep the current criteria as described under Criteria Description" & _
     " or click Edit Criteria to modify it."

    ''' <summary>
    ''' The doubled quotes inside the literal give literal quote marks around the timestamp format
    ''' in the shown text.
    ''' </summary>
    Private Const DeliveryPrompt As String = " Select the report delivery options. You can Export, E-mail and " & _
    "Print the reports using the options below. In case of export option, for each task, a sub-folder with the task" & _
    " name will be created under the specified export path. All selected reports will be exported to a time-stamped folder" & _
    " in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."

    Private Const SchedulePrompt As String = "Enter a unique task name and specify its schedule settings. "

    Private Const FinishHint As String = "Click Finish to save the task details."

    Private Const ServerSelectionText As String = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
    Private Const ServerAccountPrompt As String = "Select a server to view available users and groups. Click Select Server."
    Private Const AccountListPrompt As String = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."


    ''' <summary>
    ''' vbCrLf breaks the warning into two lines, so the Next instruction appears on its own line.
    ''' </summary>
    Private Const PermissionsEditWarning As String = "You cannot change the scheduled report for 'Permissions Reports' category during edit operation." & vbCrLf & _
                                  "Click Next to proceed."

    ''' <summary>
    ''' This warning and the note below it are the two messages for categories that allow one report
    ''' or several reports.
    ''' </summary>
    Private Const SingleReportCategoryWarning As String = "Only one report can be selected in this category."
    Private Const MultiReportNote As String = "More than one report may be selected in this category."

    ''' <summary>
    ''' This field is Public while the rest of the wizard state is Private, so code outside the form
    ''' can read or replace the task object.
    ''' </summary>
    Public gTaskSettings As ScheduledTask
    Private _advancedTaskInfo As ScheduledTaskSettings

    Private _isInitialized As Boolean

    Private _exportStepActive As Boolean

    Private _defaultPrinter As String

    Private _exportFormat As String

    ''' <summary>
    ''' Several step constants share a value: Report, Criteria and Delivery are all 6, and Domain
    ''' and Server are both 7. A value of 6 alone cannot tell which step is meant. In a Select Case
    ''' listing all three, only the first matching arm would run.
    ''' </summary>
    Private Const ReportStepIndex As Short = 6
    Private Const DomainStepIndex As Short = 7
    Private Const ServerStepIndex As Short = 7
    Private Const CriteriaStepIndex As Short = 6
    Private Const DeliveryStepIndex As Short = 6
    Private Const SummaryStepIndex As Short = 4

    ''' <summary>
    ''' The two bracketed labels mark whether a scan was full or restricted. The brackets set them
    ''' apart from plain names in the same text.
    ''' </summary>
    Private Const FullScanLabel As String = "[Full Scan]"
    Private Const RestrictedScanLabel As String = "[Restricted Scan]"

    Private _criteriaDescriptions As Collection

    ''' <summary>
    ''' The two settings objects are separate instances, both created when the form is constructed.
    ''' Changes to the account cache do not touch the delivery options, and the reverse is also
    ''' true.
    ''' </summary>
    Private _accountCache As New ReportExportSettings()
    Private _deliveryOptions As New ReportExportSettings()

    Private _currentStep As Short

    Private _isEditMode As Boolean

    Private _isDirty As Boolean

    Private _wizardStep As Short

    'variable to store the current step of the wizard
    Private _currentStep2 As Short
    ''' <summary>
    ''' Like the other Short fields, these remembered step indexes start at 0 until code assigns
    ''' them.
    ''' </summary>
    Private _lastReportIndex As Short

    Private _lastDomainIndex As Short

    Private _lastServerIndex As Short
    Private _lastCriteriaIndex As Short

    Private _lastDeliveryIndex As Short

    Private _lastScheduleIndex As Short

    Private _isStandardReport As Boolean

    Private _isDomainSelected As Boolean

    Private _domainReportsSelected As Boolean

    Private _hasCriteriaStep As Boolean

    Private _isExportEnabled As Boolean

    Private _isPrintEnabled As Boolean

    Private _hasRefreshed As Boolean
    Private _isDomainReport As Boolean

    Private _isScheduleStep As Boolean

    Private Const PermissionsCategoryName As String = "Permissions Reports"

    Private IsUserGroupMode As Boolean

    Private IsSharedFolderMode As Boolean
    Private _clickActionsEnabled As Boolean

    Private _sharedFolders As Collection

    Private _folderValidationRequired As Boolean
    Private _isFolderListValid As Boolean
    Private _isFormLoading As Boolean

    Private _isInitialized2 As Boolean

    ''' <summary>
    ''' Field initializers run before the constructor body, so the mail settings form exists before
    ''' InitializeComponent is called.
    ''' </summary>
    Private _additionalMailSettings As New NTFSAUDITOR.frmAdditionalMailSettings()

    ''' <summary>
    ''' The explicit False matches the Boolean default, so the panel counts as closed until code
    ''' sets it.
    ''' </summary>
    Private _isAdvancedOpen As Boolean = False
    ''' <summary>
    ''' These dictionaries use the default ordinal comparer, so keys differing only in case are
    ''' separate entries. Calling Add with a key that already exists throws, but assigning through
    ''' the indexer replaces the value.
    ''' </summary>
    Private _domainPaths As New System.Collections.Generic.Dictionary(Of String, String)
    Private _serverPaths As New System.Collections.Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Paths here are keyed by an Integer index rather than a name.
    ''' </summary>
    Private _pathsByIndex As New System.Collections.Generic.Dictionary(Of Integer, String)

    ''' <summary>
    ''' The status updater is created with the form, and WithEvents lets Handles clauses pick up its
    ''' events.
    ''' </summary>
    Private WithEvents objStatusUpdater As New Pelvera.Office.Application.UI.ProcessStatusUpdater(True)
    Private _selectedCount As Integer = 0
    ''' <summary>
    ''' The cancel flag starts False, and only an explicit assignment marks a request.
    ''' </summary>
    Private _cancelRequested As Boolean = False
    ''' <summary>
    ''' Until it is assigned, the criteria holds the enum's zero value.
    ''' </summary>
    Private _reportCriteria As NTFSAuditorCommon.mVariables.ObjectTypeEnum
    Private _criteriaText As String
    Private _closeConfirmed As Boolean
    Private _isSaving As Boolean
    ''' <summary>The built-in report category the task was opened for: MainForm sets it as SelectedBuiltinReportName.</summary>
    Private ReadOnly Property ReportNameFilter() As String
        Get
            ' The value is read on every access and not cached, so it follows any later change to
            ' SelectedBuiltinReportName.
            Return SelectedBuiltinReportName
        End Get
    End Property

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this designer-generated constructor.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' With DebuggerNonUserCode the debugger also steps through this disposal routine without
    ''' stopping inside it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' The container is disposed only on an explicit Dispose call, when Disposing is True.
        ' AndAlso skips the Dispose call when no container was ever created.
        If Disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        ' The base Form always runs its own cleanup, whether or not the container was present.
        MyBase.Dispose(Disposing)
    End Sub

End Class
End Namespace
