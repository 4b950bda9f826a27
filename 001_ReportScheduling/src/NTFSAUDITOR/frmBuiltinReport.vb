' Shows one built-in report in a grid: it runs the report's data collection through
' NTFSAuditorManager.Reports, then loads the stored result from the Reports database on either the
' MDB or the SQL back end. Collect stores the refresh flag, builds a ProcessingDialog with this
' form as its data collector and shows it modally; Prepare works with that dialog, runs
' CollectReport and closes it. CollectReport takes one of two paths: permission reports hand the
' dialog's window handles and controls to the collector and fill the grid once per shared folder,
' while other reports collect over the domain and server lists and fill the grid once. The query,
' database name and headers it records are what the toolbar's export, preview and email actions
' later reuse. BRSelectionInfoObject must be set before the form loads, and the shared
' GObj_DataHandler and mGlob flags are read and changed throughout.
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Public Class frmBuiltinReport

    Private Const strModuleName As String = "NTFSAUDITOR-Main-frmBuiltinReport"
    Private mstrReportHeaderName As String
    Private mstrReportViewerSQLQuery As String
    Private mstrReportDBName As String
    Private mstrFieldDisplayName As String
    ''' <summary>
    ''' Selection made before the form opens; Load already reads ReportName from it, so it has to be
    ''' assigned before the form is shown.
    ''' </summary>
    Private mBuiltinReportselectionInfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' Replaced by a new dialog on every Collect call; Prepare and CollectReport read its window
    ''' handles and text controls, so both depend on Collect having run first.
    ''' </summary>
    Private WithEvents objProcessingDlg As NTFSAuditorDomainScanner.ProcessingDialog
    ''' <summary>
    ''' Refresh flag that Collect stores and Prepare passes on to CollectReport, since Prepare
    ''' itself takes no arguments.
    ''' </summary>
    Private mblnIsRefresh As Boolean = False
    ''' <summary>
    ''' Passed to GetBuiltinReportStatus after a permission report is collected, then shown as the
    ''' generated date and handed to the permission report viewer and email calls.
    ''' </summary>
    Private mstrReportDate As String = String.Empty

    Public Property ReportDate() As String

        Get
            Return mstrReportDate
        End Get

        Set(ByVal value As String)
            mstrReportDate = value
        End Set

    End Property

    ''' <summary>
    ''' Holds the refresh flag between Collect and Prepare; true when the run comes from the
    ''' toolbar's refresh button.
    ''' </summary>
    Public Property isReferesh() As Boolean

        Get
            Return mblnIsRefresh
        End Get

        Set(ByVal value As Boolean)
            mblnIsRefresh = value
        End Set

    End Property

    Public Property BRSelectionInfoObject() As BuiltinReportSelectionInfo

        Get
            Return mBuiltinReportselectionInfo
        End Get

        Set(ByVal Value As BuiltinReportSelectionInfo)
            mBuiltinReportselectionInfo = Value
        End Set

    End Property

    Public Property ReportHeaderName() As String
        Get
            Return mstrReportHeaderName
        End Get
        Set(ByVal Value As String)
            mstrReportHeaderName = Value
        End Set
    End Property

    ''' <summary>
    ''' Last query used to fill the grid; the export, preview and email actions for non-permission
    ''' reports run it again instead of reading the grid.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstrReportViewerSQLQuery
        End Get
        Set(ByVal Value As String)
            mstrReportViewerSQLQuery = Value
        End Set
    End Property

    ''' <summary>
    ''' Database the recorded query runs against, set together with ReportViewerSQLQuery by
    ''' CollectReport.
    ''' </summary>
    Public Property ReportDBName() As String
        Get
            Return mstrReportDBName
        End Get
        Set(ByVal Value As String)
            mstrReportDBName = Value
        End Set
    End Property

    ''' <summary>
    ''' Column headers for the viewer; only the non-permission path of CollectReport assigns it, so
    ''' a permission report keeps whatever value was there before.
    ''' </summary>
    Public Property FieldDisplayName() As String
        Get
            Return mstrFieldDisplayName
        End Get
        Set(ByVal Value As String)
            mstrFieldDisplayName = Value
        End Set
    End Property

    ''' <summary>
    ''' Points the shared data handler at this form each time it becomes active, and switches off
    ''' the main form's data flag and the tree view menu item while a report window has focus.
    ''' </summary>
    Private Sub frmBuiltinReport_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        DatabaseHelper.SetDataHandler(Me, "Reports")

        'To support interaction with splpanel
        MainForm.SetDataAvailable(False)
        MainForm.MnuViewTree.Checked = False
        MainForm.MnuViewTree.Enabled = False

    End Sub

    Private Sub FrmReport_Closed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Releases the shared data handler state set by SetDataHandler before the form goes away.
        DatabaseHelper.FormUnLoad()
        'Resetting the StopMerging variable to False value to avoid leaking of this variable value to other controls.
        NTFSAuditorCommon.mGlob.StopMerge = False

    End Sub

    Private Sub FrmReport_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim KeyCode As Short = CShort(eventArgs.KeyCode)
        ' Integer division by &H10000 moves the modifier bits down: Shift (&H10000) gives 1,
        ' Control (&H20000) gives 2 and Alt (&H40000) gives 4, and they add up when combined.
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)

        'Searching from find textbox
        If KeyCode = System.Windows.Forms.Keys.Enter And txtFind.Focused Then

            DatabaseHelper.SearchData(txtFind.Text.Trim, Grd1)

        End If

    End Sub

    Private Sub FrmReport_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

        Call DatabaseHelper.InitializeDataGridView(Grd1, True)

        ' Must run before IsSearchReport is cleared and before any grid fill, since the later
        ' helper calls work through the handler set here.
        DatabaseHelper.SetDataHandler(Me, "Reports")
        ' A built-in report is no search (a Power Search leaves the shared flag set): its folder
        ' options and status are read from the report store.
        DatabaseHelper.IsSearchReport = False

        ' Dereferences the selection object, so a form loaded without BRSelectionInfoObject fails
        ' here.
        Me.Text = "Built-in Reports - " & BRSelectionInfoObject.ReportName

        Call DatabaseHelper.SetToolBarButtonsImage(tbrTools, MainForm.img16by16)

        ReportNameBox.Text = BRSelectionInfoObject.ReportName
        If BRSelectionInfoObject.IspermissionReport Then
            CollectionStatusLayout.Visible = True
        Else
            CollectionStatusLayout.Visible = False
        End If

        StatusPanel.Visible = False
        ' Clears any columns so the next fill builds them from the report's own headers.
        Grd1.ColumnCount = 0

        ' Increments the shared open-window counter held in mGlob.
        NTFSAuditorCommon.mGlob.GI_ActiveWindows = CShort(NTFSAuditorCommon.mGlob.GI_ActiveWindows + 1)

        ' Calls the resize handler directly so the main form's cancelled banner matches this
        ' window's stored status as soon as it opens.
        FrmReport_Resize(Me, New System.EventArgs())
        ' Sizes the form against its parent's client area. With a 1200-pixel-wide parent the width
        ' is 1200 - 200 = 1000; when the action timer is on, the action pane width is added and
        ' the splitter width plus 3 is subtracted. A 900-pixel-high parent gives 900 - 300 = 600.
        If MainForm.tmrAction.Enabled Then
            Me.Width = CInt(Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6) + (MainForm.fraActionPane.Width) - (MainForm.Splitter1.Width) - 3)
        Else
            Me.Width = CInt(Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6))
        End If

        Me.Height = CInt(Me.Parent.DisplayRectangle.Height - (Me.Parent.DisplayRectangle.Height / 3))

    End Sub

    ''' <summary>
    ''' Looks up the stored collection status under this window's handle string, which is the same
    ''' string CollectReport gives the collector as CurrentWindowHandle. "C" marks a cancelled run;
    ''' a minimized window always clears the banner.
    ''' </summary>
    Private Sub FrmReport_Resize(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize

        If Me.WindowState = System.Windows.Forms.FormWindowState.Maximized Or Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then

            Dim strStatus As String = String.Empty
            Dim hWnd As String = Me.Handle.ToString
            DatabaseHelper.GetBuiltinReportDataCollectionStatus(hWnd, strStatus)
            If strStatus = "C" Then
                MainForm.SetCancelled(True)
            Else
                MainForm.SetCancelled(False)
            End If

        Else
            MainForm.SetCancelled(False)
        End If

    End Sub

    ''' <summary>
    ''' True covers the grid with the status panel and shows the "Generating report" text; False
    ''' hides the panel and sends it behind the grid again.
    ''' </summary>
    Private Sub LockGridScroll(ByVal blnLock As Boolean)

        If blnLock = True Then
            StatusPanel.Visible = True
            txtStatusTitle.Text = "Generating report '" & BRSelectionInfoObject.ReportName & "'." & vbNewLine & "This may take several minutes to complete. Please wait..."
            StatusPanel.BringToFront()
            StatusPanel.Location = Grd1.Location

            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""

            FraDescription.Visible = False
            ' Virtual mode is switched off before the grid is refilled from the database.
            Grd1.VirtualMode = False
            ' Paints the panel right away, before the long collection starts, so the message is on
            ' screen while it runs.
            Me.Refresh()
            ' Brought to front a second time because the refresh and the layout changes above can
            ' reorder it.
            StatusPanel.BringToFront()

            ' Clears a cancelled warning left over from an earlier run while the new run starts.
            If MainForm.WarningLabel.Visible Then
                MainForm.SetCancelled(False)
            End If
        Else
            StatusPanel.Visible = False
            StatusPanel.SendToBack()
        End If

    End Sub

    ''' <summary>
    ''' Runs while the dialog from Collect is open: it hides the progress bar, offers cancel,
    ''' collects with the stored refresh flag, then closes the dialog and repaints the grid.
    ''' </summary>
    Public Sub Prepare()

        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")
        Dim strBuiltinReportKey As String = String.Empty
        strBuiltinReportKey = BRSelectionInfoObject.ReportKey
        CollectReport(isReferesh)
        objProcessingDlg.CloseDialog()

        Grd1.Refresh()

    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the processing dialog closes, so the caller resumes only after
    ''' collection has finished or been cancelled.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)

        isReferesh = blnRefresh
        Dim objDataCollector As Object
        objDataCollector = New NTFSAuditorDomainScanner.frmProgressDialog
        objProcessingDlg = New NTFSAuditorDomainScanner.ProcessingDialog
        objProcessingDlg.ProgressDialog = objDataCollector
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()

    End Sub

    ''' <summary>
    ''' Collects one report and loads its result into the grid. Permission reports pass the dialog's
    ''' controls to the collector for progress and cancel, then fill the grid folder by folder.
    ''' Other reports pass domain and server credentials and fill the grid once. Both paths then set
    ''' the toolbar, the status labels and the window lock.
    ''' </summary>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)

        Dim intPtr As IntPtr
        Dim strDB As String = String.Empty
        Dim strSql As String
        Dim i As Integer
        Dim blnIsFirstFolder As Boolean
        Dim strStatusMessage As String = String.Empty
        Dim strScanProfileName As String = String.Empty
        Dim strReportFolderPathName As String
        Dim objReports As New NTFSAuditorManager.Reports
        ' Only the SQL back end gets the "BR" table timestamp; MDB runs leave Gstr_TableTimeStamp
        ' unchanged.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            GObj_DataHandler.Gstr_TableTimeStamp = "BR"
        End If
        objReports.GObj_DataHandler = GObj_DataHandler
        '' here we need to set the tablename tab field (imp for transaction history)
        GObj_DataHandler.GStr_Tab = "Reports" & "-" & BRSelectionInfoObject.ReportKey

        ' Shows the status panel before any blocking work begins.
        Call LockGridScroll(True)

        '/*initilizing reports object*/
        If BRSelectionInfoObject.IspermissionReport Then

            ' The collector gets raw window handles for the dialog's name and item indicators and
            ' for its hidden cancel box, so it can post progress and detect cancel.
            objReports.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND
            objReports.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND
            objReports.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND
            intPtr = Me.Handle
            ' Handle string of this form; the Resize handler later uses the same string to read
            ' back the stored status.
            objReports.CurrentWindowHandle = intPtr.ToString
            txtStatus.Visible = True
            txtStatus.Refresh()
            txtCurrentlyProcessedFolderName.Visible = True
            txtCurrentlyProcessedFolderName.Refresh()
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            If txtStatus.Visible = True Then
                objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
            End If
            strReportFolderPathName = String.Empty
            strReportFolderPathName = BRSelectionInfoObject.ReportKey

            ' All three key groups set the same collector options. Any other permission key, such
            ' as Report213, matches none of them and collects without the connection manager or
            ' the membership and SID settings.
            If String.Equals(strReportFolderPathName, "Report214") Or
               String.Equals(strReportFolderPathName, "Report211") Or
               String.Equals(strReportFolderPathName, "Report222") Then
                objReports.ConnectionMGRObject = gobjConnectionMGR
                objReports.IncludeMembership = BRSelectionInfoObject.IncludeMembership
                objReports.IncludeSID = BRSelectionInfoObject.IncludeSID
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If
            ElseIf String.Equals(strReportFolderPathName, "Report215") Or
               String.Equals(strReportFolderPathName, "Report225") Or
               String.Equals(strReportFolderPathName, "Report212") Or
               String.Equals(strReportFolderPathName, "Report223") Then
                objReports.ConnectionMGRObject = gobjConnectionMGR
                objReports.IncludeMembership = BRSelectionInfoObject.IncludeMembership
                objReports.IncludeSID = BRSelectionInfoObject.IncludeSID
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If
            ElseIf String.Equals(strReportFolderPathName, "Report224") Then 'This is for Group access rights report
                objReports.ConnectionMGRObject = gobjConnectionMGR
                objReports.IncludeMembership = BRSelectionInfoObject.IncludeMembership
                objReports.IncludeSID = BRSelectionInfoObject.IncludeSID
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If
            End If

            ' Collects every folder in SharedFolderList in one call, using the dialog's cancel
            ' handle; the grid is filled only after this returns.
            objReports.Collect(BRSelectionInfoObject.ReportKey, objProcessingDlg.GetCancelDialogHWND(), blnRefresh, Nothing, Nothing, Nothing, BRSelectionInfoObject.SharedFolderList, strStatusMessage, Nothing, False)
            txtCurrentlyProcessedFolderName.Visible = False
            txtStatus.Text = "Loading data..."

            '/*lock the window to avoid UI to update */
            intPtr = Me.Handle
            ' Freezes painting of this window while the grid fills; the LockWindowUpdate(0) near
            ' the end releases it.
            Call DatabaseHelper.LockWindowUpdate(intPtr.ToInt32())

            ' Picks the database name for the current back end; for any other option strDB stays
            ' empty.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strDB = GObj_DataHandler.DbName("Reports")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strDB = GObj_DataHandler.SingleSQLDbName("Reports")
            End If

            ' The first index passes True as FillDGrid's last argument and every later one False,
            ' and blank entries are skipped. For {"\\a\x", "", "\\b\y"}, index 0 passes True,
            ' index 1 is skipped and index 2 passes False. If entry 0 is blank, no fill ever
            ' passes True.
            For i = 0 To UBound(BRSelectionInfoObject.SharedFolderList)
                If i = 0 Then
                    blnIsFirstFolder = True
                Else
                    blnIsFirstFolder = False
                End If
                If Not DatabaseHelper.ISEmpty(Trim(BRSelectionInfoObject.SharedFolderList(i))) Then
                    ' Sets the folder before Query is read, since Query is built for the current
                    ' folder.
                    objReports.PutUNCFolderPathName(BRSelectionInfoObject.SharedFolderList(i))
                    strSql = objReports.Query
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call DatabaseHelper.FillDGrid(GObj_DataHandler.GGrid, strSql, strDB, objReports.GetGridHeader(), , blnIsFirstFolder)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        Call DatabaseHelper.FillDGridSQL(GObj_DataHandler.GGrid, strSql, strDB, objReports.GetGridHeader(), , blnIsFirstFolder)
                    End If

                    ' Overwritten on every non-blank folder, so after the loop these hold the last
                    ' folder's query and database.
                    ReportViewerSQLQuery = strSql
                    ReportDBName = strDB
                    ReportHeaderName = BRSelectionInfoObject.ReportName
                End If
            Next

            txtStatus.Visible = False
            txtCurrentlyProcessedFolderName.Visible = False
        Else

            intPtr = Me.Handle
            Call DatabaseHelper.LockWindowUpdate(intPtr.ToInt32())
            objReports.EnumMode = ADConnectionManager.EnumerationMode
            ' Decides which lists are passed: both counters positive passes domain and server
            ' lists, only domains passes Nothing for the server lists, and only servers does the
            ' reverse. With both counters at zero nothing is collected, but the grid is still
            ' filled from the stored data below.
            If BRSelectionInfoObject.ServerCounter > 0 And BRSelectionInfoObject.DomainCounter > 0 Then

                If BRSelectionInfoObject.GroupsRequired = False Then
                    objReports.CollectBuiltinReports(BRSelectionInfoObject.ReportKey, intPtr.ToInt32(), blnRefresh, BRSelectionInfoObject.DomainList, BRSelectionInfoObject.DomainUserNameList, BRSelectionInfoObject.DomainPasswordList, BRSelectionInfoObject.ServerList, BRSelectionInfoObject.ServerUserNameList, BRSelectionInfoObject.ServerPasswordList)
                Else
                    objReports.CollectBuiltinReports(BRSelectionInfoObject.ReportKey, intPtr.ToInt32(), blnRefresh, BRSelectionInfoObject.DomainList, BRSelectionInfoObject.DomainUserNameList, BRSelectionInfoObject.DomainPasswordList, BRSelectionInfoObject.ServerList, BRSelectionInfoObject.ServerUserNameList, BRSelectionInfoObject.ServerPasswordList)
                End If
            ElseIf BRSelectionInfoObject.DomainCounter > 0 Then
                If BRSelectionInfoObject.GroupsRequired = False Then
                    objReports.CollectBuiltinReports(BRSelectionInfoObject.ReportKey, intPtr.ToInt32(), blnRefresh, BRSelectionInfoObject.DomainList, BRSelectionInfoObject.DomainUserNameList, BRSelectionInfoObject.DomainPasswordList, Nothing, Nothing, Nothing)
                Else
                    objReports.CollectBuiltinReports(BRSelectionInfoObject.ReportKey, intPtr.ToInt32(), blnRefresh, BRSelectionInfoObject.DomainList, BRSelectionInfoObject.DomainUserNameList, BRSelectionInfoObject.DomainPasswordList, Nothing, Nothing, Nothing)
                End If

            ElseIf BRSelectionInfoObject.ServerCounter > 0 Then
                If BRSelectionInfoObject.GroupsRequired = False Then
                    objReports.CollectBuiltinReports(BRSelectionInfoObject.ReportKey, intPtr.ToInt32(), blnRefresh, Nothing, Nothing, Nothing, BRSelectionInfoObject.ServerList, BRSelectionInfoObject.ServerUserNameList, BRSelectionInfoObject.ServerPasswordList)
                Else
                    objReports.CollectBuiltinReports(BRSelectionInfoObject.ReportKey, intPtr.ToInt32(), blnRefresh, Nothing, Nothing, Nothing, BRSelectionInfoObject.ServerList, BRSelectionInfoObject.ServerUserNameList, BRSelectionInfoObject.ServerPasswordList)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' gblnSortColumn2 is passed here and is also checked in Grd1_CellPainting to
                ' decide whether column 1 is merged.
                Call DatabaseHelper.FillDGrid(GObj_DataHandler.GGrid, objReports.Query, GObj_DataHandler.DbName("Reports"), objReports.GetGridHeader(), gblnSortColumn2, True)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Call DatabaseHelper.FillDGridSQL(GObj_DataHandler.GGrid, objReports.Query, GObj_DataHandler.SingleSQLDbName("Reports"), objReports.GetGridHeader(), gblnSortColumn2, True)
            End If

            ReportViewerSQLQuery = objReports.Query
            ' BackEndDbName is used here instead of the per-back-end names used for the fill
            ' above.
            ReportDBName = DatabaseHelper.BackEndDbName("Reports")
            ReportHeaderName = BRSelectionInfoObject.ReportName
            FieldDisplayName = objReports.GetGridHeader
        End If

        If Grd1.RowCount >= 1 Then
            MainForm.SetDataAvailable(False)
        End If

        ' With rows, the grid and the preview, export and email buttons are shown. With none, the
        ' description frame takes the grid's place and those buttons are disabled.
        If Grd1.RowCount >= 1 Then
            Grd1.Visible = True
            FraDescription.Visible = False
            StatusPanel.Visible = False
            SetToolBarButtonsEnabled(True)
        Else
            Grd1.Visible = False
            FraDescription.Visible = True
            StatusPanel.Visible = False
            FraDescription.Location = Grd1.Location
            SetToolBarButtonsEnabled(False)
        End If

        ' Permission reports read their stored folder options and status; the status block only
        ' runs when the first shared folder is not blank.
        If Not (BRSelectionInfoObject Is Nothing) = True And BRSelectionInfoObject.IspermissionReport = True Then
            'Ref. 512 Start
            If Not DatabaseHelper.ISEmpty(Trim(BRSelectionInfoObject.SharedFolderList(0))) Then
                Dim blnOptionstoEnumerate As Boolean = False
                Dim lngMaxRecord As Short = 0
                Dim blnFolderLevelPermReportReportLevelInputs As Boolean = False
                strScanProfileName = ""
                Dim strSharedFolderStatusInput As String = String.Empty
                ' Reads the report-level input flag for this report key from the Reports table of
                ' the current back end.
                DatabaseHelper.GetFolderPermReportLevelOptions(CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Reports"), GObj_DataHandler.SingleSQLDbName("Reports"))), BRSelectionInfoObject.ReportKey, blnFolderLevelPermReportReportLevelInputs, GObj_DataHandler.GetTableResName("Reports"))

                DatabaseHelper.GetFolderOptionsForSharedFolder(BRSelectionInfoObject.SharedFolderList(0), CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Reports"), GObj_DataHandler.SingleSQLDbName("Reports"))), BRSelectionInfoObject.ReportKey, blnOptionstoEnumerate, lngMaxRecord, GObj_DataHandler.GetTableResName("Reports"))
                ' Joins folder, enumerate flag, record limit and report-level flag with "|"; for
                ' \\srv\data, True, 100, False the input is "\\srv\data|True|100|False".
                strSharedFolderStatusInput = BRSelectionInfoObject.SharedFolderList(0) & "|" & blnOptionstoEnumerate & "|" & lngMaxRecord & "|" & blnFolderLevelPermReportReportLevelInputs
                ' strScanProfileName receives the status code and mstrReportDate is passed along;
                ' if the first folder was blank, the code stays empty and the run is shown as
                ' success.
                DatabaseHelper.GetBuiltinReportStatus(strSharedFolderStatusInput, BRSelectionInfoObject.ReportKey, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Reports"), GObj_DataHandler.SingleSQLDbName("Reports"))), strScanProfileName, GObj_DataHandler.GetTableResName("Reports"), mstrReportDate)
            End If

            'Ref. 512 End

            If strScanProfileName = "C" Then
                MainForm.SetCancelled(True)

                lblStatus.Text = "Status: Canceled"
            Else
                MainForm.SetCancelled(False)
                lblStatus.Text = "Status: Success"
            End If
            lblGeneratedDate.Text = "Generated on: " & ReportDate

            CollectionStatusLayout.Visible = True

        Else
            CollectionStatusLayout.Visible = False
        End If

        ' Releases the window lock taken in either branch so the filled grid paints.
        Call DatabaseHelper.LockWindowUpdate(0)
        objReports = Nothing
        ' Permission report settings for this key are reset after every run, so each collection
        ' starts from the settings chosen for it.
        If BRSelectionInfoObject.IspermissionReport = True Then
            DatabaseHelper.ResetPermissionreportScanprofileSettings(BRSelectionInfoObject.ReportKey)
            DatabaseHelper.ResetPermissionreportServerSettings(BRSelectionInfoObject.ReportKey)
        End If

    End Sub

    ''' <summary>
    ''' Handles ten toolbar items by name. "print", "filter" and "customize" do nothing, and
    ''' exportplus, printplus and favorites fall through the Select. Any runtime error jumps to L2,
    ''' is logged and resumes at L1.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles refreshex.Click, preview.Click, print.Click, export.Click, filter.Click, customize.Click, exportplus.Click, printplus.Click, favorites.Click, email.Click
        Dim ToolStripButton As System.Windows.Forms.ToolStripItem = CType(eventSender, System.Windows.Forms.ToolStripItem)
        Dim dtReportTable As Object

        On Error GoTo L2

        Select Case ToolStripButton.Name

            Case "refreshex"

                ' Columns are cleared before the rerun so the new fill builds its own headers.
                Grd1.ColumnCount = 0
                Call Collect(True)

            Case "export"

                ReportHeaderName = BRSelectionInfoObject.ReportName

                ' Permission reports copy the visible grid into a DataTable for the viewer; other
                ' reports rerun the recorded query against the recorded database.
                If BRSelectionInfoObject.IspermissionReport = True Then
                    Dim tblPermForPrint As New DataTable
                    DatabaseHelper.SavePermissionDataInTableForReportViwer(Grd1, tblPermForPrint)
                    DatabaseHelper.ShowReportViewerForPermissionReports(Me, tblPermForPrint, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, mstrFieldDisplayName, "Nothing", "Nothing", ReportDate)
                Else
                    DatabaseHelper.ShowReportViewerEX(Me, mstrReportViewerSQLQuery, mstrReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, mstrFieldDisplayName, "Nothing", "Nothing", False, Nothing)
                End If

            Case "preview"

                ' Shows the evaluation message before the preview opens.
                Call DatabaseHelper.ShowEvalMessageForPrint()
                ReportHeaderName = BRSelectionInfoObject.ReportName

                If BRSelectionInfoObject.IspermissionReport = True Then
                    Dim tblPermForPrint As New DataTable
                    DatabaseHelper.SavePermissionDataInTableForReportViwer(Grd1, tblPermForPrint)
                    DatabaseHelper.ShowReportViewerForPermissionReports(Me, tblPermForPrint, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, mstrFieldDisplayName, "Nothing", "Nothing", ReportDate)

                Else
                    DatabaseHelper.ShowReportViewerEX(Me, mstrReportViewerSQLQuery, mstrReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, mstrFieldDisplayName, "Nothing", "Nothing", False, Nothing)
                End If

            Case "print", "filter", "customize"
            Case "email"

                If BRSelectionInfoObject.IspermissionReport = True Then
                    Dim tblPermForPrint As New DataTable
                    DatabaseHelper.SavePermissionDataInTableForReportViwer(Grd1, tblPermForPrint)
                    DatabaseHelper.EmailReportViewerDataEXForPermissionData(Me, tblPermForPrint, mstrFieldDisplayName, "Nothing", "Nothing", False, True, ReportDate)
                Else
                    DatabaseHelper.EmailReportViewerDataEX(Me, mstrReportViewerSQLQuery, ReportDBName, mstrFieldDisplayName, "Nothing", "Nothing", False, False, Nothing)
                End If

        End Select

L1:
        dtReportTable = Nothing
        Exit Sub

L2:

        Call mGlob.WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume L1

    End Sub

    ''' <summary>
    ''' Only preview, export and email follow the row count; the other buttons stay as they are.
    ''' </summary>
    Private Sub SetToolBarButtonsEnabled(ByVal blnEnabled As Boolean)

        If blnEnabled = True Then

            preview.Enabled = True
            export.Enabled = True
            email.Enabled = True

        Else

            preview.Enabled = False
            export.Enabled = False
            email.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Merges repeated cells while painting: column 0 always, column 1 when gblnSortColumn2 is set,
    ''' and every column for the listed permission report keys. Errors are logged rather than
    ''' raised, so one failing paint does not break the grid.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting

        Dim iColumn As Integer
        Try
            DatabaseHelper.MergeSelectedRow(CType(sender, DataGridView), 0, e)
            If gblnSortColumn2 Then
                DatabaseHelper.MergeSelectedRow(CType(sender, DataGridView), 1, e)
            End If

            If (BRSelectionInfoObject.ReportKey = "Report213" Or
                BRSelectionInfoObject.ReportKey = "Report214" Or
                BRSelectionInfoObject.ReportKey = "Report215" Or
                BRSelectionInfoObject.ReportKey = "Report212" Or
                BRSelectionInfoObject.ReportKey = "Report211" Or
                BRSelectionInfoObject.ReportKey = "Report224" Or
                BRSelectionInfoObject.ReportKey = "Report225" Or
                BRSelectionInfoObject.ReportKey = "Report222" Or
                BRSelectionInfoObject.ReportKey = "Report223") Then
                For iColumn = 0 To Grd1.ColumnCount - 1
                    DatabaseHelper.MergeSelectedRow(CType(sender, DataGridView), iColumn, e)
                Next
            End If
            'added for COMPLETE WHITE SPACE problem in Allow - This Permission Field 
            Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, strModuleName, "Grd1_CellPainting")
        End Try

    End Sub

    ''' <summary>
    ''' Resizing the grid rechecks the stored cancelled status through the form's resize handler.
    ''' </summary>
    Private Sub Grd1_Resize(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Grd1.Resize

        FrmReport_Resize(Me, New System.EventArgs())

    End Sub

    Private Sub txtStatus_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged

        '/*Refresh the contents*/
        txtStatus.Refresh()
        ' DoEvents lets queued paint messages run, so status text changes show up while the
        ' collection keeps the thread busy.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub txtStatus_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.Enter

        '/*Refresh the contents*/
        txtStatus.Refresh()

    End Sub

    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged

        '/*Refresh the contents*/
        txtCurrentlyProcessedFolderName.Refresh()
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        '/*Refresh the contents*/
        txtCurrentlyProcessedFolderName.Refresh()

    End Sub

    Private Sub Grd1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown


        If e.Button = Windows.Forms.MouseButtons.Right Then

            Grd1.Focus()

            ' Sets up the main form's shared context menu for the grid before it is attached and
            ' shown at the click point.
            DatabaseHelper.SetMenuFor("Grid", 0, 0)

            Grd1.ContextMenuStrip = MainForm.mnuContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New System.Drawing.Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()

        End If

    End Sub

    ''' <summary>
    ''' Writes the grid into a table in a temporary Jet file that is rebuilt on each call. The table
    ''' layout is chosen from the number in the report key, and rows are copied by matching grid
    ''' header text to table column names. Returns True after the copy loop ends, and False for an
    ''' unknown key, a creation failure or an exception.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As System.Windows.Forms.DataGridView) As Boolean

        Dim i As Integer
        Dim J As Integer
        Dim objSource As Object = Nothing
        Dim objTarget As Object = Nothing
        Dim SQL As String
        Dim strColumnName As String
        Dim strColmnSeperatedByComma As Object
        Dim strDBName As String
        Dim strTmpMDBPath As String = "TempPermissionForPrint.ark"
        Dim blnRetValue As Boolean
        Dim lngParam As Integer

        strDBName = mGlob.CurrentPath(strTmpMDBPath, True)
        blnRetValue = False
        Try
            ' Len of a non-empty Dir result converts to True, so an existing file left by an
            ' earlier call is deleted before the new one is created.
            If Len(Dir(strDBName, FileAttribute.Normal)) Then
                Kill(strDBName)
            End If

            strColumnName = GetColumnHeaderWithSeperater(objGrid, True)
            ' Headers are split on commas, so each header text must match a column name in the
            ' CREATE TABLE below, and a header containing a comma would shift the mapping.
            strColmnSeperatedByComma = strColumnName.Split(CChar(","))

            If Not (BRSelectionInfoObject.ReportKey = "") Then
                ' "Report214" becomes "214" and then 214; an empty key leaves lngParam at 0.
                lngParam = CInt(Replace(BRSelectionInfoObject.ReportKey, "Report", ""))
            End If

            ' Each number has its own column list; any other value, including 0, jumps to L0 and
            ' the function returns its default False.
            If lngParam = 222 Then
                SQL = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf lngParam = 211 Then
                SQL = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf lngParam = 223 Then
                SQL = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Path] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf lngParam = 212 Then
                SQL = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf lngParam = 214 Then
                SQL = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf lngParam = 224 Then
                SQL = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf lngParam = 215 Then
                SQL = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf lngParam = 225 Then
                SQL = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf lngParam = 213 Then
                SQL = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            Else
                GoTo L0
            End If

            If CreateMDB(strDBName) Then

                objSource = CreateObject("ADODB.Connection")
                objTarget = CreateObject("ADODB.RecordSet")

                If NTFSAuditorCommon.mGlob.OpenConnection(objSource, strDBName) Then

                    ' The CREATE TABLE returns no recordset (adExecuteNoRecords).
                    objSource.execute(SQL, , adExecuteNoRecords)

                    ' WHERE 1=2 returns no rows but carries the table's columns, which is all
                    ' AddNew needs.
                    If NTFSAuditorCommon.mGlob.OpenRecordSet(objTarget, "SELECT * FROM [tblPermissions] WHERE 1=2", objSource, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then


                        For i = 0 To objGrid.RowCount - 1

                            ' Clearing Err per row means the check after Update only sees an error
                            ' raised by this row.
                            Err.Clear()
                            objTarget.AddNew()
                            '/*Add field by field*/
                            For J = 0 To objGrid.ColumnCount - 1

                                ' Column J of the grid goes into the table column named by header
                                ' J, so the grid's column order must follow its headers.
                                objTarget(Trim(strColmnSeperatedByComma(J))) = objGrid.Rows.Item(i).Cells(J).Value

                            Next J
                            objTarget.Update()

                            '/*Check if any error*/
                            If Err.Number <> 0 Then
                                blnRetValue = False
                                mGlob.WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SavePermissionDataInMDBForReportViwer")
                                Exit For
                            End If

                        Next i

                        blnRetValue = True

                    End If

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SavePermissionDataInMDBForReportViewer")
            blnRetValue = False

        Finally
            ' Runs on every exit from the Try, closing the connection and recordset even when
            ' creation or copying failed.
            NTFSAuditorCommon.mGlob.CloseConnection(objSource)
            NTFSAuditorCommon.mGlob.CloseRecordset(objTarget, True)
            SavePermissionDataInMDBForReportViwer = blnRetValue

        End Try

L0:
    End Function

    ''' <summary>
    ''' Builds a header list from the grid. For the headers "Folder Path" and "Owner" it returns
    ''' "[Folder Path],[Owner]", or "Folder Path,Owner" when IsHeadersByComma is True. A grid with
    ''' no columns returns Nothing.
    ''' </summary>
    Private Function GetColumnHeaderWithSeperater(ByRef objGrid As System.Windows.Forms.DataGridView, Optional ByVal IsHeadersByComma As Boolean = False) As String

        Dim i As Short
        Dim strColumn As String = Nothing
        Dim strHeaders As String = Nothing

        If objGrid.ColumnCount > 0 Then

            If IsHeadersByComma = False Then

                strHeaders = strHeaders & "[" & objGrid.Columns(0).HeaderText & "]"
                For i = 1 To CShort(objGrid.ColumnCount - 1)
                    strHeaders = strHeaders & ",[" & objGrid.Columns.Item(i).HeaderText & "]"
                Next

            Else

                strHeaders = strHeaders & objGrid.Columns(0).HeaderText
                For i = 1 To CShort(objGrid.ColumnCount - 1)
                    strHeaders = strHeaders & "," & objGrid.Columns.Item(i).HeaderText
                Next

            End If

        End If

        strColumn = strHeaders
        GetColumnHeaderWithSeperater = strColumn

    End Function

    ''' <summary>
    ''' Creates an empty database file at strPath through an ADOX catalog using the Jet 4.0 OLE DB
    ''' provider. The result is True unless creation raises an error, which is logged before False
    ''' is returned.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean

        On Error GoTo L0

        Dim Cat As Object

        CreateMDB = True
        Cat = CreateObject("ADOX.Catalog")
        Cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
        Cat = Nothing

        Exit Function
L0:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBuiltinReport", "CreateMDB")
        Return False

    End Function
    ''' <summary>
    ''' Same search as pressing Enter in the find box, run on the trimmed text against the grid.
    ''' </summary>
    Private Sub RefreshcToolStripButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles find.Click

        DatabaseHelper.SearchData(txtFind.Text.Trim(), Grd1)

    End Sub

End Class
End Namespace
