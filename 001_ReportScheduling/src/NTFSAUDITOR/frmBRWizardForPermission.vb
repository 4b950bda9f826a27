' Declares the controls, constants and shared state of a Windows Forms form for choosing servers,
' shares, folders, accounts and a built-in report, and releases its component container when the
' form is disposed. The controls are WithEvents fields, so event handlers in the other parts of
' this partial class can bind to them through Handles clauses. The Short, Boolean and String
' fields hold step, selection, sort and busy state that those handlers share. Until code assigns
' them, they default to zero, False or Nothing. Dispose releases the container before handing off
' to the base form's disposal.
Imports Pelvera.Office.Application
Imports NTFSAuditorCommon
Imports ReportScheduling
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace NTFSAUDITOR
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for non-control components. Dispose releases it only if it was created, so a form
    ''' that never assigns it still disposes without a null reference error.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents means that assigning a new control to any of these fields detaches Handles-bound
    ''' handlers from the old instance and attaches them to the new one, so replacing a control
    ''' keeps its events wired.
    ''' </summary>
    Friend WithEvents _separatorPanelOne As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _pictureBoxOne As System.Windows.Forms.PictureBox
    Friend WithEvents _pictureBoxTwo As System.Windows.Forms.PictureBox
    Friend WithEvents _descriptionLabel As System.Windows.Forms.Label
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _separatorPanelTwo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _userServerSelectionPanel As System.Windows.Forms.Panel
    Friend WithEvents _userListServersTree As System.Windows.Forms.TreeView
    Friend WithEvents _selectedTree As System.Windows.Forms.TreeView
    Friend WithEvents _userSelectionLabel As System.Windows.Forms.Label
    Friend WithEvents _shareServerSelectionPanel As System.Windows.Forms.Panel
    Friend WithEvents _sharedFolderServersTree As System.Windows.Forms.TreeView
    Friend WithEvents _shareSelectionLabel As System.Windows.Forms.Label
    Friend WithEvents _accountSelectionPanel As System.Windows.Forms.Panel
    Friend WithEvents _removeAccountButton As System.Windows.Forms.Button
    Friend WithEvents _addAccountButton As System.Windows.Forms.Button
    Friend WithEvents _selectedAccountsListView As System.Windows.Forms.ListView
    Friend WithEvents _frame12Group As System.Windows.Forms.GroupBox
    Friend WithEvents _showAccountsButton As System.Windows.Forms.Button
    Friend WithEvents _userCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _localGroupCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _globalGroupCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _foldersPanel As System.Windows.Forms.Panel
    Friend WithEvents _importFolderPathButton As System.Windows.Forms.Button
    Friend WithEvents _hideIdenticalCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _selectAllFoldersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _editFolderSettingsButton As System.Windows.Forms.Button
    Friend WithEvents _folderPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _addFolderButton As System.Windows.Forms.Button
    Friend WithEvents _foldersListView As System.Windows.Forms.ListView
    Friend WithEvents _bannerLabel As System.Windows.Forms.Label
    Friend WithEvents _infoLabel As System.Windows.Forms.Label
    Friend WithEvents _reportSelectionPanel As System.Windows.Forms.Panel
    Friend WithEvents _builtinReportTree As System.Windows.Forms.TreeView
    Friend WithEvents _profileComputerRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _selectServerRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _editProfileButton As System.Windows.Forms.Button
    Friend WithEvents _newProfileButton As System.Windows.Forms.Button
    Friend WithEvents _savedProfilesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents _infoHelpButton As System.Windows.Forms.Button
    Friend WithEvents _specifyAccountNameButton As System.Windows.Forms.Button
    Friend WithEvents _specifyAccountNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _specifyAccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents _useEnumCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _toolTipOne As System.Windows.Forms.ToolTip
    Friend WithEvents _editAccountProfileButton As System.Windows.Forms.Button
    Friend WithEvents _newAccountProfileButton As System.Windows.Forms.Button
    Friend WithEvents _savedAccountProfileCombo As System.Windows.Forms.ComboBox
    Friend WithEvents _profileUserGroupRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _label4 As System.Windows.Forms.Label
    Friend WithEvents _toolTipTwo As System.Windows.Forms.ToolTip
    Friend WithEvents _addDomainButton As System.Windows.Forms.Button
    Friend WithEvents _addToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents _addDomainToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _includeSidCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _includeMembershipCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _imageList16 As System.Windows.Forms.ImageList
    Friend WithEvents _label5 As System.Windows.Forms.Label
    Friend WithEvents _comboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents _descriptionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _descriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _label7 As System.Windows.Forms.Label
    Friend WithEvents _savedUserProfilesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents _label8 As System.Windows.Forms.Label
    Friend WithEvents _button1 As System.Windows.Forms.Button
    Friend WithEvents _infoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _savedShareProfilesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents _shareProfileInfoButton As System.Windows.Forms.Button
    Friend WithEvents _label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' Fixed identifier string for this form. Being Const, it is compiled into each use and cannot
    ''' change at run time.
    ''' </summary>
    Private Const _formIdentifier As String = "NTFSAUDITOR-Main-frmBRWizardForPermission"
    ''' <summary>
    ''' Help text describing the choice between all domains and a single domain.
    ''' </summary>
    Private Const _domainHelpText As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    ''' <summary>
    ''' Step counters are Short, so they are limited to -32768 through 32767, and both start at 0.
    ''' </summary>
    Private _initialStep As Short
    Private _currentStep As Short
    ''' <summary>
    ''' These flags start as False until code sets them.
    ''' </summary>
    Private _isInitialLoad As Boolean
    Private _isDirty As Boolean

    Private _selectedProfileIndex As Short
    Private _selectedAccountIndex As Short
    Private _selectedShareIndex As Short
    Private _currentStep2 As Short
    Private _currentPage As Short

    ''' <summary>
    ''' Sort state starts at column 0 and order 0 until assigned.
    ''' </summary>
    Private _sortColumn As Short
    Private _sortOrder As Short
    Private _isScanning As Boolean
    Private _printerInstalled As Boolean
    Private _isBusy As Boolean
    Private _finishPending As Boolean

    Private Const _sharesKeyword As String = "shares"
    Private Const _domainControllerTag As String = "dc"

    ''' <summary>
    ''' The default selection index is 1 rather than 0.
    ''' </summary>
    Private Const _defaultSelectionIndex As Short = 1

    ''' <summary>
    ''' Help text describing how servers are picked for shares and for accounts.
    ''' </summary>
    Private Const _serverHelpText As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."

    ''' <summary>
    ''' A Microsoft.VisualBasic.Collection is 1-based, so its first item is at index 1 and index 0
    ''' throws. It stays Nothing until assigned.
    ''' </summary>
    Private _selectedItems As Microsoft.VisualBasic.Collection

    Private _currentProfileName As String
    Private _currentObjectType As NTFSAuditorCommon.mVariables.ObjectTypeEnum
    Private _hideIdenticalEnabled As Boolean
    Private _importFilePath As String
    ''' <summary>
    ''' Declared WithEvents so that handlers in other parts of the class can respond to this
    ''' dialog's events.
    ''' </summary>
    Friend WithEvents _processingDialog As NTFSAuditorDomainScanner.ProcessingDialog
    Private _selectedServer As String
    Private _selectedShare As String
    Private _selectedUserGroup As String
    Private _accountsLoaded As Boolean
    Private _reportRunning As Boolean
    ''' <summary>
    ''' Holds the chosen built-in report and is Nothing until assigned.
    ''' </summary>
    Private _selectedReport As BuiltinReportSelectionInfo

    Private _isSearchActive As Boolean

    ' Constant for showing information in infomessage box
    Private Const _folderHelpText As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."

    ''' <summary>
    ''' Also WithEvents, so events raised by this status updater can be handled through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents _statusUpdater As Pelvera.Office.Application.UI.ProcessStatusUpdater

    ''' <summary>
    ''' The debugger steps over this method instead of into it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form's disposal run even if releasing the container
        ' throws.
        Try
            ' When disposing is False, the call comes from finalization, where other managed
            ' objects may already have been finalized, so the container is left alone.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Passing disposing through lets the base form apply the same split between explicit
            ' disposal and finalization.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
