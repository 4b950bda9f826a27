' Prepares the built-in report wizard when the form loads. It resets the wizard state, clears the
' domain and server tables, checks the report and enumerator stores for the current database
' backend, and fills the domain tree. The selection info and IsInputFromActionPane must be set
' before the form loads, because they choose between two paths. From the action pane, the step
' count is derived from the report key and the wizard advances one step at once. Otherwise the
' report list for the selection's category is shown as the first step.
Option Strict Off
Option Explicit On

Imports Pelvera.Office.Application
Imports Pelvera.Office
Imports Pelvera.DirectoryServices
Imports Pelvera.ReportViewer.Manager
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "
    Friend WithEvents HeaderPicture As System.Windows.Forms.PictureBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents FooterPicture As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ContentLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents fraServer As System.Windows.Forms.Panel
    Public WithEvents optDomServers0 As System.Windows.Forms.RadioButton
    Public WithEvents optDomServers2 As System.Windows.Forms.RadioButton
    Public WithEvents optDomServers1 As System.Windows.Forms.RadioButton
    Public WithEvents tvwDomServers As System.Windows.Forms.TreeView
    Public WithEvents fraCriteria As System.Windows.Forms.Panel
    Public WithEvents frCriteria1 As System.Windows.Forms.GroupBox
    Public WithEvents tvwCriteria1 As System.Windows.Forms.TreeView
    Public WithEvents frCriteria2 As System.Windows.Forms.GroupBox
    Public WithEvents optInput2 As System.Windows.Forms.RadioButton
    Public WithEvents optInput1 As System.Windows.Forms.RadioButton
    Public WithEvents txtInput As System.Windows.Forms.TextBox
    Public WithEvents cboInput As System.Windows.Forms.ComboBox
    Public WithEvents optInput0 As System.Windows.Forms.RadioButton
    Public WithEvents tvwCriteria2 As System.Windows.Forms.TreeView
    Public WithEvents lblInput As System.Windows.Forms.Label
    Public WithEvents fraGroupsList As System.Windows.Forms.Panel
    Public WithEvents cmdRemove As System.Windows.Forms.Button
    Public WithEvents Frame_2 As System.Windows.Forms.GroupBox
    Public WithEvents Frame2 As System.Windows.Forms.Panel
    Public WithEvents txtDomName As System.Windows.Forms.TextBox
    Public WithEvents optDom0 As System.Windows.Forms.RadioButton
    Public WithEvents optDom1 As System.Windows.Forms.RadioButton
    Public WithEvents lblName As System.Windows.Forms.Label
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents txtAcctName As System.Windows.Forms.TextBox
    Public WithEvents optAcctType2 As System.Windows.Forms.RadioButton
    Public WithEvents optAcctType1 As System.Windows.Forms.RadioButton
    Public WithEvents optAcctType0 As System.Windows.Forms.RadioButton
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdAdd As System.Windows.Forms.Button
    Public WithEvents tvwAccounts As System.Windows.Forms.TreeView
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents fraReportSelection As System.Windows.Forms.Panel
    Public WithEvents tvwBuiltinReports As System.Windows.Forms.TreeView
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents ProfileCombo As System.Windows.Forms.ComboBox
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents StatusToolTip As System.Windows.Forms.ToolTip
#End Region

    Private WithEvents mobjProcessingDialog As NTFSAuditorDomainScanner.ProcessingDialog
    ''' <summary>
    ''' Stores the selection that OnFormLoad later reads for ReportKey, ReportName and
    ''' ReportCategory, so it has to be assigned before the form is shown.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(ByVal Value As BuiltinReportSelectionInfo)
            _reportSelection = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _isInfoVisible; when True, OnFormLoad skips the report list and starts past it
    ''' with the already chosen report.
    ''' </summary>
    Public Property IsInputFromActionPane() As Boolean
        Get
            IsInputFromActionPane = _isInfoVisible
        End Get
        Set(ByVal Value As Boolean)
            _isInfoVisible = Value
        End Set
    End Property

    Private Sub OnEventNoOp(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

    End Sub

    Private Sub OnFormLoad(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The shared image list supplies the "Report" image key and the category image key used by
        ' AddReportCategory.
        tvwBuiltinReports.ImageList = MainForm.ImgListTvw
        tvwDomServers.ImageList = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Call NTFSAuditorCommon.mGlob.Zap("tblDomains", NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "")
        Call NTFSAuditorCommon.mGlob.Zap("tblServers", NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "")
        ' Cleared here, then HasPrinter sets it to True if at least one installed printer is
        ' enumerated.
        _isDomainSelected = False

        HasPrinter()

        'Set varibales
        _domainSelectionIndex = 0
        _checkedNodeTotal = 0
        _checkedServerCount = 0
        _currentStep = 1
        _totalSteps = 3
        _isAccountSelected = False

        optDomServers0.Checked = True
        ' Only the MDB and SQL backends are checked; any other backend value skips both calls.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb("Reports")
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Reports")
        End If

        ' The domain tree is filled on both load paths, even though the server panel starts hidden
        ' on each.
        DatabaseHelper.FillTreeWithDomainsEX(tvwDomServers, _includeDomainServers, False, "unchecked", True)

        If IsInputFromActionPane Then
            Dim lngReportNum As Integer
            ' With an empty key the number stays 0, which falls in the first branch and gives 3
            ' steps.
            If _reportSelection.ReportKey <> "" Then
                ' A key such as "Report215" becomes 215, which lies between 200 and 300 and is not
                ' over 220, so _totalSteps is 3.
                lngReportNum = Replace(_reportSelection.ReportKey, "Report", "")
            End If
            ' Bounds are strict, so a report number of exactly 100 or 200, or any value of 300 or
            ' more, reaches the final branch and gives 2 steps.
            If lngReportNum < 100 Then
                _totalSteps = 3
            ElseIf lngReportNum > 100 And lngReportNum < 200 Then
                _totalSteps = 4
            ElseIf lngReportNum > 200 And lngReportNum < 300 Then
                If lngReportNum > 220 Then
                    _totalSteps = 5
                Else
                    _totalSteps = 3
                End If
            Else
                _totalSteps = 2
            End If
            ' The counts are shown one lower because the report choice step is skipped; with
            ' _currentStep 1 and 4 steps this reads "Step 0 of 3".
            lblInfo.Text = "Step " & _currentStep - 1 & " of " & _totalSteps - 1
            UpdateStepDescription()
        Else
            lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
            UpdateStepDescription()
        End If


        ' cmdOK serves as Back and cmdCancel as Next, which is why cmdCancel is the sender passed
        ' to AdvanceWizardStep below.
        cmdOK.Text = "&Back"
        cmdCancel.Text = "&Next"
        cmdOK.Enabled = False
        cmdCancel.Enabled = False

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If

        _previousReportKey = "."
        If IsInputFromActionPane Then
            fraServer.Visible = False
            fraCriteria.Visible = False
            fraReportSelection.Visible = False
            Me.Text = "Built-in report Wizard (" & _reportSelection.ReportName & ")"

            DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(ProfileCombo, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))
            ' From here to the end of the method, any error, including one raised out of
            ' AdvanceWizardStep, is skipped and execution resumes at the next statement.
            On Error Resume Next
            ' Simulates pressing Next so the wizard moves straight past the report selection step.
            AdvanceWizardStep(cmdCancel, New System.EventArgs())
        Else
            fraServer.Visible = False
            fraGroupsList.Visible = False
            fraCriteria.Visible = False
            fraReportSelection.Visible = True
            DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(ProfileCombo, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))
            AddReportCategory(_reportSelection.ReportCategory)
            tvwBuiltinReports.ExpandAll()
            ' Nodes(0) is the first root node; the category node added just above is the only root
            ' this method adds.
            tvwBuiltinReports.SelectedNode = tvwBuiltinReports.Nodes(0)

            UpdateStepDescription()
        End If
        ' optDomServers0 was checked earlier in this method, so in ActiveDirectory enumeration
        ' mode the button normally starts visible but disabled.
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
            tsAdDomain.Visible = True
            If optDomServers1.Checked = True Then
                tsAdDomain.Enabled = True
            Else
                tsAdDomain.Enabled = False
            End If
        Else
            tsAdDomain.Visible = False
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' The flag stays False when no printer is installed, and also when enumeration raises an
    ''' error, since On Error Resume Next skips it.
    ''' </summary>
    Sub HasPrinter()
        On Error Resume Next
        Dim prn_Renamed As Object
        For Each prn_Renamed In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            _isDomainSelected = True
        Next
    End Sub


    Private Sub AddReportCategory(ByVal strCategory As String)
        Dim mobjReport As NTFSAuditorManager.Reports
        mobjReport = New NTFSAuditorManager.Reports
        ' The Reports object shares the startup data handler, so the GStr_Tab set below is visible
        ' to it.
        mobjReport.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        ' The category node has an empty key, and the category name serves as its text and both
        ' image keys.
        Dim ReportsNode As TreeNode = tvwBuiltinReports.Nodes.Add("", strCategory, strCategory, strCategory)
        ' For a category named "Security" the tab becomes "Reports-Security"; it is set before the
        ' titles are fetched.
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & strCategory
        Dim strReportTitles As Object
        Dim strReportKeys() As String

        Dim i As Short
        strReportTitles = mobjReport.GetReportTitles
        Dim strReportName As String
        Dim strReportKey As String
        For i = 0 To UBound(strReportTitles)
            ' Each title is split at its first semicolon: "Folder Access;Report215" gives the name
            ' "Folder Access" and the key "Report215". A title with no semicolon makes the length
            ' -1, which Mid rejects with an exception.
            strReportName = Mid(strReportTitles(i), 1, InStr(strReportTitles(i), ";") - 1)
            strReportKey = Mid(strReportTitles(i), InStr(strReportTitles(i), ";") + 1)
            ' The report key becomes the node key, and that is the string from which the step
            ' count is later derived.
            Dim mReportNode As TreeNode = ReportsNode.Nodes.Add(strReportKey, strReportName, "Report", "Report")
            ' The description is kept in Tag so it can be shown when the node is chosen, without
            ' another lookup.
            mReportNode.Tag = mobjReport.GetReportDescription(strReportKey)
        Next
        mobjReport = Nothing
        strReportTitles = Nothing
        strReportKeys = Nothing
    End Sub


End Class
End Namespace
