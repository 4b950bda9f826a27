' Declares the designer-generated half of a Windows Forms main window. It holds fields for the
' toolbar, status-bar labels, context menus, action-pane panels and picture boxes, image lists,
' dialogs and a file-system watcher. It also holds private flags and values for busy, loaded,
' filtered and updating states, search matches, a pending report name and an active index. Fields
' declared WithEvents can be bound to handlers through Handles clauses in the other part of the
' partial class, and Dispose releases the component container before handing off to the base Form.
' Option Strict Off applies only to this file, allowing late binding and implicit narrowing
' conversions here.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.Management
Imports System.Threading
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Pelvera.Common
Imports Pelvera.Common.Utility
Imports NTFSSecurityAuditorCommon.LogManagement
Imports NTFSSecurityAuditorCommon.Utilities
Imports NTFSAuditorManager
Imports Pelvera.Office.Application.Outlook
Imports Pelvera.Office.Application
Imports Pelvera.Office.Application.WindowsManagement
Imports NTFSSecurityAuditorManager.Utilities
Imports NTFSSecurityAuditorManager.UI.Wizards
Imports NTFSAuditorCommon
Imports NTFSSecurityAuditorCommon.Domain
Imports System.Threading.Thread
Imports Microsoft.Win32
Imports Pelvera.DirectoryServices
Imports Pelvera.DirectoryServices.ActiveDirectory
Imports NTFSSecurityAuditorManager.UI.ARK

Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to its events and any handler
    ''' would have to be attached with AddHandler. Being Public, it can be reassigned or
    ''' reconfigured by any code that holds the form.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Picture2 As System.Windows.Forms.Panel
    Public WithEvents ImgToolBar As System.Windows.Forms.ImageList
    Public WithEvents WarningLabel As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents filterStatus As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents custom As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents MessageLabel As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents ProgressLabel As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' Shadows hides the inherited Form.HelpButton Boolean property by name. Code that refers to
    ''' HelpButton through a MainForm reference reaches this toolbar button, while code holding the
    ''' object as a plain Form still reaches the base property that controls the caption-bar help
    ''' button.
    ''' </summary>
    Friend Shadows WithEvents HelpButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Like ToolTip1, this dialog is Public but not WithEvents, so its events cannot be handled
    ''' with a Handles clause.
    ''' </summary>
    Public CdlgPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents mnuContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MnuPopupRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupCustomize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupExportP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupPrintP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupPowerExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupCompare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupSep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupFav As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents imgPrint As System.Windows.Forms.ImageList
    Friend WithEvents resourcesEx As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents newreports As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents sbrPanel As System.Windows.Forms.Panel
    Friend WithEvents BuiltinResourceReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinPermissionReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuActionPane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fraActionPane As System.Windows.Forms.Panel
    Friend WithEvents pbDown As System.Windows.Forms.PictureBox
    Friend WithEvents pbUP As System.Windows.Forms.PictureBox
    Friend WithEvents fraStandardAction As System.Windows.Forms.Panel
    Friend WithEvents pbHideOFF As System.Windows.Forms.PictureBox
    Friend WithEvents fraActionTitle As System.Windows.Forms.Panel
    Friend WithEvents pbClose As System.Windows.Forms.PictureBox
    Friend WithEvents pbAutoHide As System.Windows.Forms.PictureBox
    Friend WithEvents lblActionTitle As System.Windows.Forms.Label
    Friend WithEvents pbHideON As System.Windows.Forms.PictureBox
    Friend WithEvents tbAction As System.Windows.Forms.ToolStrip
    Friend WithEvents tlpShowActionFrame As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' If its SynchronizingObject is not set, FileSystemWatcher raises its events on a thread-pool
    ''' thread, so handlers that touch controls on this form must marshal back to the UI thread.
    ''' </summary>
    Friend WithEvents FileSystemWatcher1 As System.IO.FileSystemWatcher
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImgListTvw As System.Windows.Forms.ImageList
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents fraActionOpenButton As System.Windows.Forms.Panel
    Friend WithEvents CMenuForActionPane As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnuActionOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuActionAutoHide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuActionClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tblBuiltinResource As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tblBuiltinPermission As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBuiltinPermission As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBuiltinResource As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinUserReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinDomainReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScanProfileManager111 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ARKHIVE As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ArchiveBuiltinReportsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArchiveStandardReportsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArchivePermissionsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArchiveResourcesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArchiveUserGroupsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArchiveDomainsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScanProfileManagerSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ArchiveMenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ArchiveSchedulesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CompareToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HistoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigurationSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuToolSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuToolSep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ComputersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UsersAndGroupsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewSearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SavedSearchesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollectUsers As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsmnuShowWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigurationWizardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SharesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AuditingSACLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SharesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Holds the Module Name
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MODULE_NAME As String = "NTFSAuditor-MDIArk"

    ''' <summary>
    ''' These Boolean fields start as False, so every state they track counts as off until some code
    ''' in the class sets it.
    ''' </summary>
    Private _isBusy As Boolean

    Private _isReportLoaded As Boolean

    Private _isFiltered As Boolean

    Private _isUpdating As Boolean

    ''' <summary>
    ''' The array stays Nothing until assigned, so code reading it must test for Nothing before
    ''' taking its Length or indexing into it. An array with zero elements is a different state from
    ''' Nothing.
    ''' </summary>
    Private _searchMatches() As TreeNode

    ''' <summary>
    ''' Starts as Nothing until a report name is stored, so callers comparing or using it must allow
    ''' for Nothing as well as an empty string.
    ''' </summary>
    Private _pendingReportName As String

    ''' <summary>
    ''' Starts at 0, which is also the index of the first element of any zero-based collection, so
    ''' the value 0 alone does not show that nothing has been chosen.
    ''' </summary>
    Private _activeIndex As Integer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only when called through the public Dispose path, not from the
        ' finalizer. Managed components such as the container are released only then, because
        ' during finalization they may already have been collected.
        If Disposing Then
            ' The container may be Nothing when the designer created no components needing it, so
            ' it is checked before Dispose is called on it.
            If Not (Me._components Is Nothing) Then
                Me._components.Dispose()
            End If
        End If
        ' The base call runs whether or not Disposing is True, so the Form always releases its
        ' window handle and child controls, even when called from the finalizer.
        MyBase.Dispose(Disposing)
    End Sub
End Class
End Namespace
