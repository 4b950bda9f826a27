' Declares the controls and the working state of a stepped wizard form. The controls are a banner
' with step labels, Back/Next/Finish/Close buttons, and several panels built from split
' containers, tree views, list views, a grid and export settings. The lists, strings, flags and a
' dictionary carry the user's selections from one step to the next. The constructor lays out the
' controls through InitializeComponent. Dispose releases the designer's component container before
' the base form tears down its own resources.
Option Strict On
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.ComponentModel
Imports Microsoft.Win32
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports System.Diagnostics

Namespace NTFSAUDITOR
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The banner area shows the current step's title and description above the page panels that
    ''' follow.
    ''' </summary>
    Friend WithEvents pnlBanner As System.Windows.Forms.Panel
    Friend WithEvents lblStepDescription As System.Windows.Forms.Label
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' The navigation buttons move between steps, finish the wizard or close the form.
    ''' </summary>
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdFinish As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    ''' <summary>
    ''' The category page offers two mutually exclusive radio options that choose between the
    ''' report-based and date-based selection paths.
    ''' </summary>
    Friend WithEvents pnlCategorySelection As System.Windows.Forms.Panel
    Friend WithEvents optByreport As System.Windows.Forms.RadioButton
    Friend WithEvents optByDate As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' The reference-selection page pairs a tree view with nested split containers so that archive
    ''' names and their report lists sit side by side.
    ''' </summary>
    Friend WithEvents pnlRefSelByArchives As System.Windows.Forms.Panel
    Friend WithEvents spcont2RefSelection As System.Windows.Forms.SplitContainer
    Friend WithEvents trvRefNameSelByArchives As System.Windows.Forms.TreeView
    ''' <summary>
    ''' The export-settings page holds the show-or-export choice, the destination path with its
    ''' browse button, the format labels and a rich-text summary.
    ''' </summary>
    Friend WithEvents pnlExportSettings As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents spcontComparebyArchive As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlCompSelByArchives As System.Windows.Forms.Panel
    Friend WithEvents trvArchiveNameCompSelByArchives As System.Windows.Forms.TreeView
    Friend WithEvents optShowresults As System.Windows.Forms.RadioButton
    Friend WithEvents optExportresults As System.Windows.Forms.RadioButton
    Friend WithEvents gbExport As System.Windows.Forms.GroupBox
    Friend WithEvents cmdExportBrowse As System.Windows.Forms.Button
    Friend WithEvents txtExportpath As System.Windows.Forms.TextBox
    Friend WithEvents lblformat As System.Windows.Forms.Label
    Friend WithEvents lblExportFormat As System.Windows.Forms.Label
    Friend WithEvents lblExportPath As System.Windows.Forms.Label
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' A shared image list that the tree views on the different pages can draw node icons from.
    ''' </summary>
    Friend WithEvents imgTreeImages As System.Windows.Forms.ImageList
    Friend WithEvents PnlRepSelByReports As System.Windows.Forms.Panel
    Friend WithEvents SpCon4RepSeleByReports As System.Windows.Forms.SplitContainer
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CboRepSelByreports As System.Windows.Forms.ComboBox
    Friend WithEvents trvRepSelByreports As System.Windows.Forms.TreeView
    Friend WithEvents PnlServerSelByreports As System.Windows.Forms.Panel
    Friend WithEvents SpCon5ServerSelByreports As System.Windows.Forms.SplitContainer
    Friend WithEvents trvSerSettingsByreports As System.Windows.Forms.TreeView
    Friend WithEvents ToolStrip4 As System.Windows.Forms.ToolStrip
    Friend WithEvents CloseToolStripButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' This grid lists per-report server settings, with a single text column declared below it.
    ''' </summary>
    Friend WithEvents dgServerSelByreports As System.Windows.Forms.DataGridView
    Friend WithEvents ReportName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlRefServerTimeSelByreports As System.Windows.Forms.Panel
    Friend WithEvents spconRefServerTimeSelByreports As System.Windows.Forms.SplitContainer
    Friend WithEvents trvRefServerTimeSelByreports As System.Windows.Forms.TreeView
    Friend WithEvents cmdRemoveRefServerTimeByreports As System.Windows.Forms.Button
    Friend WithEvents cmdAddRefServerTimeByreports As System.Windows.Forms.Button
    Friend WithEvents pnlCompTimeSelection As System.Windows.Forms.Panel
    Friend WithEvents spconCompTimeSelectByreports As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdAddComparedTimeByreports As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents trvCompTimeSelection As System.Windows.Forms.TreeView
    Friend WithEvents spCon3ByArchives As System.Windows.Forms.SplitContainer
    Friend WithEvents lstRefArchiveNameSelectionByArchives As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents trvReportlistRefSeleByArchives As System.Windows.Forms.TreeView
    Friend WithEvents ToolStripReports As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents TlbutHide As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolstripShowReport As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolstripShow As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents spcontComparebyArchiveSeleItems As System.Windows.Forms.SplitContainer
    Friend WithEvents ChkSelallCompSelByArchives As System.Windows.Forms.CheckBox
    Friend WithEvents lstvArchiveNameCompSelByArchives As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents trvReportListCompSelByArchives As System.Windows.Forms.TreeView
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox

#Region "Variables"

    ''' <summary>
    ''' The identifying string for this form, public and constant, so other code can refer to the
    ''' module by name.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main--frmArchiveComparisonwizard"
    ''' <summary>
    ''' The wizard's step counter starts at 1. The next two fields hold fixed step numbers, 5 and 7,
    ''' which the step logic can compare against.
    ''' </summary>
    Private _currentStep As Integer = 1
    Private _reportStep As Integer = 5
    Private _resultStep As Integer = 7
    ''' <summary>
    ''' Each selection list is created empty when the form is constructed rather than left as
    ''' Nothing. Code that reads them before the user selects anything sees a count of zero instead
    ''' of a null reference.
    ''' </summary>
    Private _referenceArchives As List(Of String) = New List(Of String)()
    Private _comparedArchives As List(Of String) = New List(Of String)()
    Private AbsoluteReportList As List(Of String) = New List(Of String)()
    Private _compareArchiveNames As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' ReferenceArchivePath and _referenceArchivePath are separate fields because the underscore
    ''' makes their names differ. Both start as empty strings.
    ''' </summary>
    Private ReferenceArchivePath As String = String.Empty
    Private _referenceArchivePath As String = String.Empty
    Private CompareArchiveList As List(Of String) = New List(Of String)()
    Private _archiveNameList As List(Of String) = New List(Of String)()
    Private ReportNameList As List(Of String) = New List(Of String)()
    Private ReferenceArchiveKey As String = String.Empty
    Private ReferenceArchiveForReports As String = String.Empty
    Private CompareArchiveForReports As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' The processing dialog is created together with the form, so every wizard instance owns one.
    ''' </summary>
    Private _progressDialog As New NTFSAuditorDomainScanner.ProcessingDialog()
    Private _itemToLoadValue As String = String.Empty
    Private ReportNames As New List(Of String)()
    ''' <summary>
    ''' Both helper dialogs are instantiated eagerly with each wizard and declared WithEvents.
    ''' Handles clauses in this class can therefore react to their events without wiring them up by
    ''' hand.
    ''' </summary>
    Private WithEvents objProgressDlg As frmServerSelection = New frmServerSelection()
    Private WithEvents objtimeperiodselection As frmTimePeriodSelectionByreports = New frmTimePeriodSelectionByreports()
    ''' <summary>
    ''' These flags start False and record whether a comparison is running and whether the user
    ''' asked for an export.
    ''' </summary>
    Private _isComparing As Boolean = False
    Private UnapplicableServers As List(Of String) = New List(Of String)()
    Private ReportsWithUnapplicableServers As List(Of String) = New List(Of String)()
    Private _exportRequested As Boolean = False
    ''' <summary>
    ''' Maps one string key to one string value. Dictionary forbids duplicate keys, so adding an
    ''' existing key a second time throws unless the entry is replaced through the indexer.
    ''' </summary>
    Private ApplicableServersByReport As Dictionary(Of String, String) = New Dictionary(Of String, String)()

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Field initializers above run before this constructor body. The lists, dialogs and flags
    ''' therefore already exist when InitializeComponent creates and arranges the controls.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally guarantees that the base form is disposed even if releasing the
        ' components throws.
        Try
            ' Components are released only on an explicit Dispose call (disposing True), not
            ' during finalization, and only if the container was created. This guards against a
            ' Nothing reference.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Calling the base implementation last lets the Form release its window handle and
            ' child controls after this class's own resources are gone.
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

End Class
End Namespace
