' Declares the fields for the controls of a Windows Forms form, including buttons, panels, list
' views, check boxes, text boxes, labels, picture boxes and tool tips, plus a private
' processing-dialog reference. Every field is WithEvents, so a method of the class can bind to its
' events with a Handles clause. Assigning a new object to a field moves those bindings to that
' object. No field gets a value here, so each is Nothing until it is assigned.
Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Designer Section"
    ''' <summary>
    ''' Friend fields are visible only inside this assembly, while the Public ones, such as
    ''' cmdClose, can also be reached from other assemblies.
    ''' </summary>
    Friend WithEvents PreviewPictureLeft As System.Windows.Forms.PictureBox
    Friend WithEvents PreviewPictureRight As System.Windows.Forms.PictureBox
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents SeparatorLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents pnlFolders As System.Windows.Forms.Panel
    Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
    Public WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
    Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
    Public WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents cmdAddFolder As System.Windows.Forms.Button
    Public WithEvents lvwFolders As System.Windows.Forms.ListView
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents AddServerButton As System.Windows.Forms.Button
    ''' <summary>
    ''' FolderToolTip, PathToolTip and HintToolTip are separate ToolTip components, and each keeps
    ''' its own tip text per control, so which tip a control shows depends on the component its text
    ''' was set through.
    ''' </summary>
    Friend WithEvents FolderToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents PathToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents InnerPanel As System.Windows.Forms.Panel
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SecondaryPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents SearchNameLabel As System.Windows.Forms.Label
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents pnlAccountsSelection As System.Windows.Forms.Panel
    Friend WithEvents AccountComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents ListView3 As System.Windows.Forms.ListView
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PermissionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ProfileTipButton As System.Windows.Forms.Button
    Friend WithEvents ServerAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AuditOptionsPanel As System.Windows.Forms.Panel
#End Region

    ''' <summary>
    ''' Because this field is WithEvents, its Handles bindings follow whichever dialog it holds, and
    ''' setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As NTFSAuditorDomainScanner.ProcessingDialog
End Class
End Namespace
