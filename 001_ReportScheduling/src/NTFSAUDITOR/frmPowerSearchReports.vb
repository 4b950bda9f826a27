' Hosts a Power Search report window that runs a permission or audit search through a Reports
' collector, fills the grid Grd1 from the resulting query, and offers preview, export and e-mail
' of the rows shown. The caller sets BRSelectionInfoObject, and ASACLInfo for audit searches,
' before the form loads, then calls Collect, which builds a modal ProcessingDialog that points
' back at this form. Prepare relies on that dialog already existing: it runs CollectReport and
' then closes the dialog. CollectReport stores the last query, database name and header in the
' report properties, and the toolbar handlers later pass these to the viewer and e-mail routines.
' Collection status is read back per window handle from a status table, and a stored "C" marks the
' report as canceled in the main form.
Imports System.Data
Imports System.IO
Imports NTFSAuditorCommon
Imports Pelvera.Office.Application
Imports NTFSAuditorManager
Imports ReportScheduling


Namespace NTFSAUDITOR
Public Class frmPowerSearchReports

    ''' <summary>
    ''' Module name written to the log by CollectReport and cmdShowSummary_Click; some other
    ''' handlers log under their own literal names instead.
    ''' </summary>
    Private Const C_MODULE As String = "NTFSAUDITOR-Main-frmPowerSearchReports"
    ''' <summary>
    ''' Backing fields for the report properties at the end of the class; CollectReport and the
    ''' export, preview and e-mail branches write and read them.
    ''' </summary>
    Private mstrReportHeaderName As String
    Private mstrReportViewerSQLQuery As String
    Private mstrReportDBName As String
    Private mstrFieldDisplayName As String
    ''' <summary>
    ''' Search selection for this window; it must be assigned through BRSelectionInfoObject before
    ''' Load runs, because Load and almost every handler read it without a null check.
    ''' </summary>
    Private m_objBRSelectionInfo As BuiltinReportSelectionInfo

    ''' <summary>
    ''' Created anew by each Collect call and then used by Prepare and CollectReport for progress
    ''' handles and text controls.
    ''' </summary>
    Private WithEvents objProcessingDlg As NTFSAuditorDomainScanner.ProcessingDialog
    ''' <summary>
    ''' Refresh flag carried from Collect to Prepare, which passes it on to CollectReport and from
    ''' there to the collector.
    ''' </summary>
    Public Property isReferesh As Boolean = False
    ''' <summary>
    ''' Passed to GetBuiltinReportStatus after collection, then shown as "Generated on:" and handed
    ''' to every viewer and e-mail call.
    ''' </summary>
    Public Property ReportDate As String = String.Empty
    ''' <summary>
    ''' Audit search selection (shares, permissions, report name), read only on the audit branch
    ''' (Report256) and by the summary dialog.
    ''' </summary>
    Private mobjASACLInfo As AuditInfoSelection

    ''' <summary>
    ''' On every activation, re-registers this window as the "Power Search" data handler and
    ''' disables the main form's tree view menu item, since this report has no tree.
    ''' </summary>
    Private Sub frmBuiltinReport_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        SetDataHandler(Me, "Power Search")
        MainForm.SetDataAvailable(False)
        MainForm.MnuViewTree.Checked = False
        MainForm.MnuViewTree.Enabled = False
    End Sub

    ''' <summary>
    ''' Runs the shared unload routine and clears the global StopMerge flag so that later grids
    ''' start with merging allowed.
    ''' </summary>
    Private Sub frmBuiltinReport_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        FormUnLoad()
        StopMerge = False
    End Sub

    Private Sub frmBuiltinReport_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short
        Dim shift As Short
        KeyCode = CShort(e.KeyCode)
        shift = CShort(e.KeyData \ &H10000)

        ' Key code 13 is Enter; pressing it while the find box has focus runs the same search as
        ' the find button.
        If KeyCode = 13 And txtFind.Focused Then
            SearchData(txtFind.Text.Trim(), Grd1)
        End If
    End Sub

    Private Sub frmBuiltinReport_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
    End Sub

    ''' <summary>
    ''' Prepares an empty grid and sizes the window relative to its MDI parent; no data is collected
    ''' here, because that waits for Collect.
    ''' </summary>
    Private Sub frmBuiltinReport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim objGrid As DataGridView

        objGrid = Grd1
        InitializeDataGridView(objGrid, True)
        Grd1 = objGrid
        SetDataHandler(Me, "Power Search")
        ' Both the caption and the report name box come from the selection object, so a missing
        ' selection fails at this point.
        Me.Text = "Power Search Reports - " & m_objBRSelectionInfo.SearchReportName
        SetToolBarButtonsImage(Me.tbrTools, MainForm.img16by16)
        txtReportName.Text = m_objBRSelectionInfo.SearchReportName
        fraStatus.Visible = False
        Grd1.ColumnCount = 0
        ' Counts this window in the global open-window tally.
        GI_ActiveWindows += 1
        ' Runs the resize logic once so that the main form's canceled indicator matches this
        ' report's stored status from the start.
        SplitContainer1_Resize(Me, New System.EventArgs)

        ' With the action pane's timer running, the width also takes in the pane less the splitter
        ' and 3 pixels. Example: parent width 1200, pane 250, splitter 4 gives 1200 - 200 + 250 -
        ' 4 - 3 = 1243; without the pane the width is 1000.
        If MainForm.tmrAction.Enabled Then
            Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6 + MainForm.fraActionPane.Width - MainForm.Splitter1.Width - 3

        Else
            Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6
        End If

        ' Height is two thirds of the parent's client height; for example, 900 becomes 600.
        Me.Height = Me.Parent.DisplayRectangle.Height - Me.Parent.DisplayRectangle.Height / 3

    End Sub

    ''' <summary>
    ''' Despite its name, this handles the form's own Resize and is also called from Load and
    ''' Grd1_Resize. When the window is visible (normal or maximized), it looks up the stored
    ''' collection status by this window's handle and sets the main form's canceled state; a
    ''' minimized window always clears it.
    ''' </summary>
    Private Sub SplitContainer1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim sTemp As String

        If Me.WindowState = FormWindowState.Maximized Or Me.WindowState = FormWindowState.Normal Then
            sTemp = String.Empty
            GetPowerSearchDataCollectionStatus(Me.Handle.ToString, sTemp)
            If sTemp = "C" Then
                MainForm.SetCancelled(True)
            Else
                MainForm.SetCancelled(False)
            End If
        Else
            MainForm.SetCancelled(False)
        End If

    End Sub

    ''' <summary>
    ''' True overlays the status frame on the grid's position, clears both progress texts, hides the
    ''' "no data" description and turns off the grid's virtual mode before collection; False hides
    ''' the frame and sends it behind.
    ''' </summary>
    Private Sub ShowHideFromView(ByVal bKey As Boolean)
        If bKey = True Then

            Me.fraStatus.Visible = True
            Me.txtStatusTitle.Text = "Generating search report '" & m_objBRSelectionInfo.SearchReportName & "'." & vbCrLf & "This may take several minutes to complete. Please wait..."

            Me.fraStatus.BringToFront()
            Me.fraStatus.Location = Me.Grd1.Location
            Me.txtStatus.Text = ""
            Me.txtCurrentlyProcessedFolderName.Text = ""
            Me.FraDescription.Visible = False
            Me.Grd1.VirtualMode = False
            ' Forces an immediate repaint so the overlay appears before the long-running
            ' collection blocks the UI thread; the frame is then raised again so that it stays on
            ' top.
            Me.Refresh()
            Me.fraStatus.BringToFront()
            ' A visible warning label on the main form is cleared by resetting the canceled state
            ' as a new run starts.
            If MainForm.WarningLabel.Visible = True Then
                MainForm.SetCancelled(False)
            End If
        Else
            Me.fraStatus.Visible = False
            Me.fraStatus.SendToBack()
        End If

    End Sub
    ''' <summary>
    ''' Sets up the dialog as an indeterminate "Collecting data..." box with a cancel button, runs
    ''' CollectReport with the refresh flag stored by Collect, then closes the dialog and repaints
    ''' the grid.
    ''' </summary>
    Public Sub Prepare()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")
        Dim s As String = String.Empty

        s = Me.m_objBRSelectionInfo.ReportKey
        CollectReport(isReferesh)
        objProcessingDlg.CloseDialog()
        Me.Grd1.Refresh()
    End Sub
    ''' <summary>
    ''' Records the refresh flag, builds a new ProcessingDialog around a fresh progress form, names
    ''' this form as its data collector and shows it modally, so the call returns only after the
    ''' dialog closes.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        Dim obj As Object

        isReferesh = blnRefresh
        obj = New NTFSAuditorDomainScanner.frmProgressDialog
        objProcessingDlg = New NTFSAuditorDomainScanner.ProcessingDialog
        objProcessingDlg.ProgressDialog = obj
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()

    End Sub


    ''' <summary>
    ''' Runs one report collection and loads its rows into Grd1. Permission search reports
    ''' (IspermissionReport and IsSearchReport both set) are collected share by share and loaded
    ''' from PowerSearch.dat or the per-machine SQL database. All other reports go through a
    ''' domain/server collection and load from the "Reports" database. Afterwards it reads the
    ''' stored status for the first share to set the canceled/success label. Any exception is logged
    ''' and ends the method without rethrowing.
    ''' </summary>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)
        Dim blnIsDomainLevel As Boolean
        Dim clnCollect As Reports
        Dim strPermDBName As String = String.Empty
        Dim i As Integer
        Dim strPermSQLQuery As String
        Dim strStatus As String = String.Empty
        Dim strReportStatus As String = String.Empty
        Dim strReportKey As String
        Dim strSharedFolderOptions As String
        Dim shWhereCondition As Short
        Dim blnAccessmask As Boolean

        clnCollect = New Reports
        Try
            ' The SQL backend marks the data handler's table timestamp as "PowerSearch" before the
            ' collector is wired to the shared data handler.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
            End If
            clnCollect.GObj_DataHandler = GObj_DataHandler
            ' The tab key "Reports-" plus the report key, for example "Reports-Report255", tells
            ' the shared data handler which report this run belongs to.
            GObj_DataHandler.GStr_Tab = "Reports-" & m_objBRSelectionInfo.ReportKey
            ShowHideFromView(True)
            If m_objBRSelectionInfo.IspermissionReport And m_objBRSelectionInfo.IsSearchReport Then
                ' Hands the collector the handles of the dialog's report-name indicator, item
                ' indicator and hidden text box. This form's handle string becomes
                ' CurrentWindowHandle, the same key that GetPowerSearchDataCollectionStatus uses
                ' to find the status row.
                clnCollect.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND
                clnCollect.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND
                clnCollect.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND
                clnCollect.CurrentWindowHandle = Me.Handle.ToString
                txtStatus.Visible = True
                txtStatus.Refresh()
                txtCurrentlyProcessedFolderName.Visible = True
                txtCurrentlyProcessedFolderName.Refresh()
                objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
                objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
                ' txtStatus was made visible just above, so this check holds here and the cancel
                ' text control is always passed on.
                If txtStatus.Visible = True Then
                    clnCollect.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                strReportKey = String.Empty
                strReportKey = Me.m_objBRSelectionInfo.ReportKey
                ' Report255 is the non-audit permission search, which takes the ACE types, basic,
                ' advanced and common permissions, file inclusion, exact match and inheritance
                ' settings from the selection object; Report256 below is the audit search, which
                ' takes its permissions and exact-match flag from ASACLInfo instead.
                If m_objBRSelectionInfo.IsSearchReport AndAlso Not m_objBRSelectionInfo.IsAuditReport AndAlso String.Equals(strReportKey, "Report255") Then
                    clnCollect.ConnectionMGRObject = gobjConnectionMGR
                    clnCollect.SelectedAceTypes = Me.m_objBRSelectionInfo.SelectedAceTypes
                    clnCollect.BasicPermissions = Me.m_objBRSelectionInfo.BasicPermissions
                    clnCollect.AdvancedPermissions = Me.m_objBRSelectionInfo.AdvancedPermissions
                    clnCollect.CommonPermissions = m_objBRSelectionInfo.CommonPermissions
                    clnCollect.ReportName = m_objBRSelectionInfo.SearchReportName
                    clnCollect.IsSearchReport = True
                    clnCollect.IncludeFiles = Me.m_objBRSelectionInfo.IncludeFiles
                    clnCollect.ExactPermissions = Me.m_objBRSelectionInfo.ExactPermissions
                    clnCollect.InheritanceMode = Me.m_objBRSelectionInfo.InheritanceMode
                    clnCollect.IsBasic = Me.m_objBRSelectionInfo.IsBasic

                    If txtStatus.Visible = True Then
                        clnCollect.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                        clnCollect.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                    End If
                    If txtCurrentlyProcessedFolderName.Visible = True Then
                        clnCollect.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl

                    End If
                ElseIf m_objBRSelectionInfo.IsSearchReport AndAlso m_objBRSelectionInfo.IsAuditReport AndAlso String.Equals(strReportKey, "Report256") Then
                    clnCollect.ConnectionMGRObject = gobjConnectionMGR
                    clnCollect.ReportName = m_objBRSelectionInfo.SearchReportName
                    clnCollect.IsSearchReport = True
                    clnCollect.IsAuditReport = True
                    clnCollect.ExactPermissions = ASACLInfo.IsExactPermissions
                    clnCollect.AdvancedPermissions = ASACLInfo.Permissions
                    clnCollect.AuditReportInfoSelection = ASACLInfo
                    If txtStatus.Visible = True Then
                        clnCollect.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                        clnCollect.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                    End If
                    If txtCurrentlyProcessedFolderName.Visible = True Then
                        clnCollect.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl

                    End If
                End If
                ' A single collector call covers the whole shared folder list; the optional
                ' domain, server and group arguments are left out, and the dialog's cancel handle
                ' is passed so that the collection can be interrupted.
                clnCollect.Collect(Me.m_objBRSelectionInfo.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, , , , Me.m_objBRSelectionInfo.SharedFolderList, strStatus, Nothing, m_objBRSelectionInfo.IsSearchReport)
                txtCurrentlyProcessedFolderName.Visible = False
                txtStatus.Text = "Loading data..."

                ' Stops window redraw while the grid is filled one share at a time; the matching
                ' LockWindowUpdate(0) comes after the status label is set.
                WindowsNetwork.User32.LockWindowUpdate(Me.Handle.ToInt32)
                ' The MDB backend reads from PowerSearch.dat under the application path; the SQL
                ' backend uses a per-machine database, for example "NTFSSecurityAuditor-WS01" on a
                ' machine named WS01.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    strPermDBName = CurrentPath("PowerSearch.dat", True)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    strPermDBName = "NTFSSecurityAuditor-" & My.Computer.Name
                End If


                If m_objBRSelectionInfo.IsSearchReport AndAlso m_objBRSelectionInfo.IsAuditReport = False Then
                    ' Each non-blank share in the list sets the collector's UNC path, takes its
                    ' query and adds its rows to Grd1. The report query, database and header are
                    ' overwritten on each pass, so the last non-blank share's query is the one
                    ' kept for export.
                    For i = 0 To UBound(m_objBRSelectionInfo.SharedFolderList)
                        ' Only the first list entry (i = 0) passes True as FillDGrid's last
                        ' argument; with three shares the values are True, False, False. If the
                        ' first entry is blank, no share gets True.
                        blnAccessmask = i = 0
                        If Not NTFSAuditorCommon.mGlob.ISEmpty(Trim(m_objBRSelectionInfo.SharedFolderList(i))) Then
                            clnCollect.PutUNCFolderPathName(m_objBRSelectionInfo.SharedFolderList(i))
                            strPermSQLQuery = clnCollect.Query

                            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                FillDGrid(Grd1, strPermSQLQuery, strPermDBName, clnCollect.GetGridHeader, False, blnAccessmask)
                            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                                FillDGridSQL(Grd1, strPermSQLQuery, strPermDBName, clnCollect.GetGridHeader, False, blnAccessmask)
                            End If
                            Me.ReportViewerSQLQuery = strPermSQLQuery
                            Me.ReportDBName = strPermDBName
                            Me.ReportHeaderName = Me.m_objBRSelectionInfo.ReportName

                        End If
                    Next i
                ElseIf m_objBRSelectionInfo.IsSearchReport AndAlso m_objBRSelectionInfo.IsAuditReport Then
                    Dim objwrapper As ShareFolderWrapper
                    ' Same per-share fill as above, driven by the audit selection's share
                    ' wrappers; the header name comes from ASACLInfo rather than the selection
                    ' object.
                    For Each objwrapper In ASACLInfo.ShareWrapper

                        ' i is still 0 on this branch because the For loop above did not run, so
                        ' the first wrapper gets True; setting i to 1 makes every later wrapper
                        ' get False.
                        blnAccessmask = i = 0
                        i = 1


                        If Not NTFSAuditorCommon.mGlob.ISEmpty(Trim(objwrapper.ShareName)) Then

                            clnCollect.PutUNCFolderPathName(objwrapper.ShareName)
                            strPermSQLQuery = clnCollect.Query
                            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                FillDGrid(Grd1, strPermSQLQuery, strPermDBName, clnCollect.GetGridHeader, False, blnAccessmask)
                            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                                FillDGridSQL(Grd1, strPermSQLQuery, strPermDBName, clnCollect.GetGridHeader, False, blnAccessmask)
                            End If
                            Me.ReportViewerSQLQuery = strPermSQLQuery
                            Me.ReportDBName = strPermDBName
                            Me.ReportHeaderName = Me.ASACLInfo.ReportName

                        End If
                    Next

                End If

                txtStatus.Visible = False
                txtCurrentlyProcessedFolderName.Visible = False

            Else
                ' Non-search path: the enumeration mode comes from the connection manager, and the
                ' counters decide which lists reach the collector (domains and servers, domains
                ' only, or servers only), with the groups list added when GroupsRequired is set.
                ' When both counters are 0, no collection runs, but the grid is still filled from
                ' the collector's query.
                WindowsNetwork.User32.LockWindowUpdate(Me.Handle.ToInt32)
                clnCollect.EnumMode = ADConnectionManager.EnumerationMode
                If CDbl(m_objBRSelectionInfo.ServerCounter) > 0 And CDbl(m_objBRSelectionInfo.DomainCounter) > 0 Then
                    If m_objBRSelectionInfo.GroupsRequired = False Then
                        clnCollect.Collect(m_objBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, m_objBRSelectionInfo.DomainList, m_objBRSelectionInfo.ServerList, , , , Nothing, False)
                    Else
                        clnCollect.Collect(m_objBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, m_objBRSelectionInfo.DomainList, m_objBRSelectionInfo.ServerList, m_objBRSelectionInfo.GroupsList, , , Nothing, False)
                    End If
                ElseIf CDbl(m_objBRSelectionInfo.DomainCounter) > 0 Then
                    If m_objBRSelectionInfo.GroupsRequired = False Then
                        clnCollect.Collect(m_objBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, m_objBRSelectionInfo.DomainList, , , , , Nothing, False)
                    Else
                        clnCollect.Collect(m_objBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, m_objBRSelectionInfo.DomainList, , m_objBRSelectionInfo.GroupsList, , , Nothing, False)
                    End If
                ElseIf CDbl(m_objBRSelectionInfo.ServerCounter) > 0 Then
                    If m_objBRSelectionInfo.GroupsRequired = False Then
                        clnCollect.Collect(m_objBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, , m_objBRSelectionInfo.ServerList, , , , Nothing, False)
                    Else
                        clnCollect.Collect(m_objBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, , m_objBRSelectionInfo.ServerList, m_objBRSelectionInfo.GroupsList, , , Nothing, False)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                    ' Sort-by-second-column follows the global flag here, and the first-column
                    ' flag is always True, unlike the per-share fills above.
                    FillDGrid(Grd1, clnCollect.Query, GObj_DataHandler.DbName("Reports"), clnCollect.GetGridHeader, gblnSortColumn2, True)

                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    FillDGridSQL(Grd1, clnCollect.Query, GObj_DataHandler.SingleSQLDbName("Reports"), clnCollect.GetGridHeader, gblnSortColumn2, True)

                End If
                Me.ReportViewerSQLQuery = clnCollect.Query
                Me.ReportDBName = GObj_DataHandler.DbName("Power Search")
                Me.ReportHeaderName = Me.m_objBRSelectionInfo.ReportName
                Me.FieldDisplayName = clnCollect.GetGridHeader

            End If
            ' Any rows turn off the main form's data-available state.
            If Grd1.RowCount >= 1 Then
                MainForm.SetDataAvailable(False)
            End If

            ' With rows, the grid is shown and preview, export and e-mail are enabled. With none,
            ' the description panel takes the grid's place and those three buttons are disabled.
            If Grd1.RowCount >= 1 Then
                Grd1.Visible = True
                FraDescription.Visible = False
                fraStatus.Visible = False
                ShowEnableToolBarButtons(True)
            Else
                Grd1.Visible = False
                FraDescription.Visible = True
                fraStatus.Visible = False
                FraDescription.Location = Grd1.Location
                ShowEnableToolBarButtons(False)
            End If

            ' The status lookup uses only the first share (list entry 0, or the first audit
            ' wrapper). The audit branch checks the wrapper count first, while the permission
            ' branch indexes entry 0 directly.
            If m_objBRSelectionInfo.IsSearchReport AndAlso m_objBRSelectionInfo.IsAuditReport = False Then
                If Not m_objBRSelectionInfo Is Nothing Then
                    If Not NTFSAuditorCommon.mGlob.ISEmpty(Trim(m_objBRSelectionInfo.SharedFolderList(0))) Then
                        blnIsDomainLevel = False
                        shWhereCondition = 0
                        blnAccessmask = False
                        strReportStatus = ""
                        strSharedFolderOptions = String.Empty
                        ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both
                        ' called and only the one matching the backend is passed on. The three
                        ' option variables reset above are passed to the two lookup calls before
                        ' they are joined below.
                        GetFolderPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), m_objBRSelectionInfo.ReportKey, blnAccessmask, GObj_DataHandler.GetTableResName("Power Search"))
                        GetFolderOptionsForSharedFolder(m_objBRSelectionInfo.SharedFolderList(0), IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), m_objBRSelectionInfo.SearchReportName, blnIsDomainLevel, shWhereCondition, GObj_DataHandler.GetTableResName("Power Search"))
                        ' Pipe-joined key of share path, domain-level flag, where condition and
                        ' access-mask flag; with their initial values it would read
                        ' "\\srv\data|False|0|False", since Booleans concatenate as "True" or
                        ' "False".
                        strSharedFolderOptions = m_objBRSelectionInfo.SharedFolderList(0) & "|" & blnIsDomainLevel & "|" & shWhereCondition & "|" & blnAccessmask
                        GetBuiltinReportStatus(strSharedFolderOptions, m_objBRSelectionInfo.SearchReportName, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), strReportStatus, GObj_DataHandler.GetTableResName("Power Search"), ReportDate)

                    End If
                End If
            ElseIf m_objBRSelectionInfo.IsSearchReport AndAlso m_objBRSelectionInfo.IsAuditReport Then
                If ASACLInfo.ShareWrapper.Count > 0 AndAlso Not NTFSAuditorCommon.mGlob.ISEmpty(Trim(ASACLInfo.ShareWrapper(0).ShareName)) Then
                    blnIsDomainLevel = False
                    shWhereCondition = 0
                    blnAccessmask = False
                    strReportStatus = ""
                    strSharedFolderOptions = String.Empty
                    GetFolderPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), m_objBRSelectionInfo.ReportKey, blnAccessmask, GObj_DataHandler.GetTableResName("Power Search"))
                    GetFolderOptionsForSharedFolder(ASACLInfo.ShareWrapper(0).ShareName, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), m_objBRSelectionInfo.SearchReportName, blnIsDomainLevel, shWhereCondition, GObj_DataHandler.GetTableResName("Power Search"))
                    strSharedFolderOptions = ASACLInfo.ShareWrapper(0).ShareName & "|" & blnIsDomainLevel & "|" & shWhereCondition & "|" & blnAccessmask
                    GetBuiltinReportStatus(strSharedFolderOptions, m_objBRSelectionInfo.SearchReportName, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), strReportStatus, GObj_DataHandler.GetTableResName("Power Search"), ReportDate)

                End If
            End If
            ' A stored status of "C" is shown as canceled on both this form and the main form; any
            ' other value, including an empty one, counts as success.
            If strReportStatus = "C" Then
                MainForm.SetCancelled(True)
                lblStatus.Text = "Status: Canceled"

            Else
                MainForm.SetCancelled(False)
                lblStatus.Text = "Status: Success"
            End If
            lblGenerated.Text = "Generated on: " & ReportDate
            WindowsNetwork.User32.LockWindowUpdate(0)

            clnCollect = Nothing
            ' Permission reports that are not searches get their scan-profile and server settings
            ' for this report key reset after collection.
            If m_objBRSelectionInfo.IspermissionReport And Not m_objBRSelectionInfo.IsSearchReport Then
                ResetPermissionreportScanprofileSettings(m_objBRSelectionInfo.ReportKey)
                ResetPermissionreportServerSettings(m_objBRSelectionInfo.ReportKey)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, C_MODULE, "CollectReport")
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables preview, export and e-mail together; the other toolbar buttons are not
    ''' touched.
    ''' </summary>
    Private Sub ShowEnableToolBarButtons(ByVal bEnable As Boolean)
        If bEnable = True Then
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
    ''' One handler for every toolbar button, routed by the item's Name. Errors jump to L2, are
    ''' logged, and resume at L1 so that the handler always returns normally.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles export.Click, print.Click, customize.Click, filter.Click, email.Click, preview.Click, refreshex.Click, exportplus.Click, printplus.Click, favorites.Click
        Dim objTb As System.Windows.Forms.ToolStripItem
        Dim objTable As Object
        Dim objPermTable As System.Data.DataTable
        Dim objEmailTable As System.Data.DataTable
        objTb = CType(sender, ToolStripItem)

        On Error GoTo L2
        Select Case objTb.Name
            Case "refreshex"
                ' Clearing the columns first lets the re-run rebuild the grid from scratch;
                ' Collect(True) shows the modal progress dialog again with the refresh flag set.
                Grd1.ColumnCount = 0
                Collect(True)
            Case "export"
                ' The placeholder name "<New search(unsaved)>" is matched without regard to case
                ' and stored without its angle brackets; a saved search's own name is used
                ' unchanged.
                If String.Equals(Me.m_objBRSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = Me.m_objBRSelectionInfo.SearchReportName
                End If

                ' Permission search rows are copied from the grid into a new DataTable for the
                ' viewer. Other reports re-run the stored query against the stored database name.
                If m_objBRSelectionInfo.IspermissionReport And m_objBRSelectionInfo.IsSearchReport Then
                    objPermTable = New System.Data.DataTable
                    SavePermissionDataInTableForReportViwer(Me.Grd1, objPermTable)

                    ShowReportViewerForPermissionReports(Me, objPermTable, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, Me.mstrFieldDisplayName, "Nothing", "Nothing", ReportDate)
                Else
                    ShowReportViewerEX(Me, Me.mstrReportViewerSQLQuery, Me.mstrReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, Me.mstrFieldDisplayName, "Nothing", "Nothing", False, ReportDate)
                End If
            Case "preview"
                ' Preview and e-mail choose the grid-copy path on IspermissionReport alone, while
                ' export also requires IsSearchReport.
                ShowEvalMessageForPrint()
                If String.Equals(Me.m_objBRSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = Me.m_objBRSelectionInfo.SearchReportName
                End If

                If m_objBRSelectionInfo.IspermissionReport Then
                    objPermTable = New System.Data.DataTable
                    SavePermissionDataInTableForReportViwer(Me.Grd1, objPermTable)

                    ShowReportViewerForPermissionReports(Me, objPermTable, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, Me.mstrFieldDisplayName, "Nothing", "Nothing", ReportDate)
                Else
                    ShowReportViewerEX(Me, Me.mstrReportViewerSQLQuery, Me.mstrReportDBName, NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow, Me.mstrFieldDisplayName, "Nothing", "Nothing", False, ReportDate)
                End If
            Case "print"
            Case "filter"
            Case "customize"
            Case "email"

                If String.Equals(Me.m_objBRSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = Me.m_objBRSelectionInfo.SearchReportName
                End If

                If m_objBRSelectionInfo.IspermissionReport Then
                    objEmailTable = New System.Data.DataTable
                    SavePermissionDataInTableForReportViwer(Me.Grd1, objEmailTable)

                    EmailReportViewerDataEXForPermissionData(Me, objEmailTable, Me.mstrFieldDisplayName, "Nothing", "Nothing", False, True, ReportDate)
                Else
                    EmailReportViewerDataEX(Me, Me.mstrReportViewerSQLQuery, Me.ReportDBName, Me.mstrFieldDisplayName, "Nothing", "Nothing", False, False, ReportDate)
                End If
        End Select
L1:
        objTable = Nothing
        Exit Sub
L2:
        WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume L1
    End Sub

    ''' <summary>
    ''' Runs for every painted cell. Column 0 is always passed to the merge routine and column 1
    ''' only when the global second-sort flag is set; search reports also pass every index from 1 to
    ''' ColumnCount. The last column is then set to fill the remaining width with a 200-pixel
    ''' minimum.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        Dim intCounter As Integer
        MergeSelectedRow(sender, 0, e)
        If gblnSortColumn2 Then
            MergeSelectedRow(sender, 1, e)
        End If
        If m_objBRSelectionInfo.IsSearchReport = True Then
            For intCounter = 1 To Grd1.ColumnCount Step 1
                MergeSelectedRow(sender, intCounter, e)
            Next
        End If

        Grd1.Columns((Grd1.Columns.Count - 1)).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns((Grd1.Columns.Count - 1)).MinimumWidth = 200

    End Sub

    ''' <summary>
    ''' Grid resizes re-run the form's resize logic so that the canceled indicator stays in step
    ''' with the stored status.
    ''' </summary>
    Private Sub Grd1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grd1.Resize

        SplitContainer1_Resize(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Repaints and pumps messages on each text change, so progress text written during a long
    ''' collection on the UI thread becomes visible at once.
    ''' </summary>
    Private Sub txtStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.TextChanged
        Me.txtStatus.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub txtStatus_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.Enter
        Me.txtStatus.Refresh()
    End Sub

    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        Me.txtCurrentlyProcessedFolderName.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        Me.txtCurrentlyProcessedFolderName.Refresh()
    End Sub

    ''' <summary>
    ''' A right click focuses the grid, prepares the main form's shared context menu for "Grid" and
    ''' opens it at the cursor position.
    ''' </summary>
    Private Sub Grd1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Grd1.Focus()
            SetMenuFor("Grid", 0, 0)
            Grd1.ContextMenuStrip = MainForm.mnuContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the grid into a fresh temporary database file as table tblPermissions so that a
    ''' viewer can read it. The report number picks the table layout: "Report214" becomes 214
    ''' through Replace and CInt, which selects six columns with memo fields for the long type and
    ''' effective-permission texts. Report numbers without a layout, or an empty key, return False
    ''' without creating anything.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView) As Boolean

        Dim rsInsight As Object = Nothing
        Dim cnInsight As Object = Nothing
        Dim strsql As String
        Dim intRecordNo As Integer
        Dim iColumnCount As Integer
        Dim bResult As Boolean
        Dim shReportkey As Integer
        Dim strGridHeader As String
        Dim strInGridPerm As Object

        Dim strMDBName As String = "TempPermissionForPrint.ark"
        Dim strCurrentMDBName As String = CurrentPath(strMDBName, True)

        bResult = False
        Try
            ' Dir returns an empty string when the file is absent, so an existing file is deleted
            ' first and the database is always created new.
            If Len(Dir(strCurrentMDBName)) Then
                Kill(strCurrentMDBName)
            End If

            strGridHeader = GetGridHeader(objGrid, True)
            ' The unbracketed header list ("Owner,User Name") is split on commas, and each trimmed
            ' piece names the recordset field that receives the cell in that column position.
            strInGridPerm = strGridHeader.Split(","c)

            If Not Me.m_objBRSelectionInfo.ReportKey = "" Then shReportkey = CInt(Replace(Me.m_objBRSelectionInfo.ReportKey, "Report", ""))

            If shReportkey = 222 Then
                strsql = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), " & _
                "[Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf shReportkey = 211 Then
                strsql = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name]" & _
                " TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf shReportkey = 223 Then
                strsql = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Path] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf shReportkey = 212 Then
                strsql = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf shReportkey = 214 Then
                strsql = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf shReportkey = 224 Then
                strsql = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf shReportkey = 215 Then
                strsql = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf shReportkey = 225 Then
                strsql = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf shReportkey = 213 Then
                strsql = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            Else
                Exit Function
            End If

            If CreateMDB(strCurrentMDBName) Then
                cnInsight = CreateObject("ADODB.Connection")
                rsInsight = CreateObject("ADODB.RecordSet")
                If OpenConnection(cnInsight, strCurrentMDBName) Then
                    ' The DDL runs without building a recordset (adExecuteNoRecords).
                    cnInsight.execute(strsql, , adExecuteNoRecords)
                    ' The WHERE 1=2 filter opens an updatable recordset on the new table without
                    ' reading any rows, only so that AddNew and Update can append each grid row.
                    If OpenRecordSet(rsInsight, "SELECT * FROM [tblPermissions] WHERE 1=2", cnInsight, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then
                        For intRecordNo = 0 To (objGrid.RowCount - 1) Step 1
                            Err.Clear()
                            rsInsight.AddNew()
                            For iColumnCount = 0 To (objGrid.ColumnCount - 1) Step 1
                                rsInsight(Trim(strInGridPerm(iColumnCount))) = objGrid.Rows(intRecordNo).Cells(iColumnCount).Value
                            Next
                            rsInsight.Update()
                            If Err.Number <> 0 Then
                                bResult = False
                                WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer")
                                Exit For
                            End If
                        Next
                        bResult = True
                    End If
                End If
            End If
        Catch
            Call WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SavePermissionDataInMDBForReportViewer")
            bResult = False
        Finally
            CloseConnection(cnInsight)
            CloseRecordset(rsInsight, True)
            SavePermissionDataInMDBForReportViwer = bResult
        End Try
    End Function

    ''' <summary>
    ''' Joins the grid's header texts with commas in column order. With blnDBName False, each is
    ''' bracketed for SQL ("[Owner],[User Name]"); with True, they are bare ("Owner,User Name"). A
    ''' grid with no columns returns Nothing.
    ''' </summary>
    Private Function GetGridHeader(ByRef objGrid As DataGridView, Optional ByVal blnDBName As Boolean = False) As String
        Dim i As Short
        Dim ReturnVal As String = Nothing
        Dim strSQL As String = Nothing

        If objGrid.ColumnCount > 0 Then

            If Not blnDBName Then
                strSQL = strSQL & "[" & objGrid.Columns(0).HeaderText & "]"
                For i = 1 To objGrid.ColumnCount - 1 Step 1
                    strSQL = strSQL & ",[" & objGrid.Columns.Item(i).HeaderText & "]"
                Next
            Else
                strSQL = strSQL & objGrid.Columns(0).HeaderText
                For i = 1 To objGrid.ColumnCount - 1 Step 1
                    strSQL = strSQL & "," & objGrid.Columns.Item(i).HeaderText
                Next

            End If

        End If
        ReturnVal = strSQL

        GetGridHeader = ReturnVal
    End Function

    ''' <summary>
    ''' Copies the grid into ResultTable: one column per header text, then one row per grid row
    ''' filled by column position. A duplicate header, or a grid with no columns (where the header
    ''' list is Nothing and the Split fails), lands in Catch and returns False after logging.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        Dim intRecordNo As Integer
        Dim iColumnCount As Integer
        Dim vntData As Object
        Dim strGridHeader As String
        Dim objdr As DataRow
        Dim bResult As Boolean

        bResult = False

        Try
            strGridHeader = GetGridHeader(objGrid, True)
            vntData = strGridHeader.Split(","c)
            For Each strheader As String In vntData
                ResultTable.Columns.Add(strheader)
            Next
            For intRecordNo = 0 To (objGrid.RowCount - 1) Step 1
                Err.Clear()
                objdr = ResultTable.NewRow
                For iColumnCount = 0 To (objGrid.ColumnCount - 1) Step 1
                    objdr(iColumnCount) = objGrid.Rows(intRecordNo).Cells(iColumnCount).Value
                Next
                ResultTable.Rows.Add(objdr)
                If Err.Number <> 0 Then
                    bResult = False
                    WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next
            bResult = True
        Catch
            Call WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "SavePermissionDataInTableForReportViewer")
            bResult = False
        Finally
            SavePermissionDataInTableForReportViwer = bResult
        End Try
    End Function

    ''' <summary>
    ''' Creates an empty Jet 4.0 database file at strPath through ADOX. Returns True unless the
    ''' create call raises, in which case the error is logged and False is returned.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        On Error GoTo L0
        Dim M_DB As Object
        CreateMDB = True
        M_DB = CreateObject("ADOX.Catalog")
        M_DB.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
        M_DB = Nothing
        Exit Function
L0:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchReports", "CreateMDB")
        CreateMDB = False
    End Function

    ''' <summary>
    ''' The find button runs the same trimmed-text search as pressing Enter in the find box.
    ''' </summary>
    Private Sub txtFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles find.Click
        SearchData(txtFind.Text.Trim(), Grd1)
    End Sub

#Region "Search Report Data Collecting Process Control "
    ''' <summary>
    ''' Reads the ReportStatus stored for a window handle: from tblStatus in PowerSearch.dat on the
    ''' MDB backend, or from PowerSearchtblStatus in the per-machine SQL database. strStatus stays
    ''' empty when no row matches, and is not touched when neither backend is selected. Chr(91) and
    ''' Chr(93) are the square brackets around the names.
    ''' </summary>
    Public Sub GetPowerSearchDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        Dim strSql As String
        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing
        Dim strPermDBName As String
        On Error GoTo L1
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            strStatus = ""
            strSql = "Select " & Chr(91) & "ReportStatus" & Chr(93) & " from tblStatus where [" & "CurrentWindowHandle]" & "=" & Quotes(windowhandle)
            oConn = CreateObject("ADODB.Connection")
            oRs = CreateObject("ADODB.Recordset")
            strPermDBName = "PowerSearch.dat"

            If OpenConnection(oConn, CurrentPath(strPermDBName, True)) Then
                If OpenRecordSet(oRs, strSql, oConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) Then
                    If Not oRs.Eof Then
                        strStatus = oRs("ReportStatus").value
                    End If
                End If
                CloseRecordset(oRs, True)
            End If
            CloseConnection(oConn)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            If NTFSAuditorCommon.mGlob.OpenDBConnectionEx(oConn, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                strStatus = String.Empty
                strSql = "Select " & Chr(91) & "ReportStatus" & Chr(93) & " from " & Chr(91) & "PowerSearchtblStatus" & Chr(93) & " where " & Chr(91) & "CurrentWindowHandle" & Chr(93) & "=" & Quotes(windowhandle)

                If OpenRecordsetEx(oConn, oRs, strSql) Then
                    If Not oRs.Eof Then
                        strStatus = oRs("ReportStatus").value
                    End If
                End If
                NTFSAuditorCommon.mGlob.CloseRecordsetEx(oRs)
            End If
            NTFSAuditorCommon.mGlob.CloseDBConnectionEx(oConn)
        End If
' Reached both after normal completion and by Resume L0 after an error, so MDB objects left open
' by a failure are closed here; SQL objects are not reopened or closed again.
L0:
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If Not oConn Is Nothing Then
                CloseConnection(oConn)
            End If
            If Not oRs Is Nothing Then
                CloseRecordset(oRs, True)
            End If
        End If

        Exit Sub
L1:
        Call WriteToLog(Err.Number, Err.Description, "modglob", "GetPowerSearchReportDataCollectionStatus")
        Resume L0
    End Sub
#End Region

    ''' <summary>
    ''' Opens the summary form modally, loaded with both the search selection and the audit
    ''' selection; failures are logged and the window stays as it is.
    ''' </summary>
    Private Sub cmdShowSummary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdShowSummary.Click
        Dim objFrmSummary As SearchSettingsForm
        objFrmSummary = New SearchSettingsForm
        Try
            objFrmSummary.LoadNewSearchSummary(Me.m_objBRSelectionInfo, Me.ASACLInfo)
            objFrmSummary.ShowDialog()
            objFrmSummary = Nothing
        Catch e1 As Exception
            Call WriteToLog(Err.Number, Err.Description, C_MODULE, "cmdShowSummary_Click")
        End Try

    End Sub


    ''' <summary>
    ''' Header passed to the viewer; CollectReport sets it to the selection's report name, and
    ''' export, preview and e-mail replace it with the search name.
    ''' </summary>
    Public Property ReportHeaderName() As String
        Get
            Return mstrReportHeaderName
        End Get
        Set(ByVal value As String)
            mstrReportHeaderName = value
        End Set
    End Property

    ''' <summary>
    ''' Query from the most recent fill, used by export, preview and e-mail for reports not copied
    ''' from the grid.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstrReportViewerSQLQuery
        End Get
        Set(ByVal value As String)
            mstrReportViewerSQLQuery = value
        End Set
    End Property

    Public Property ReportDBName() As String
        Get
            Return mstrReportDBName
        End Get
        Set(ByVal value As String)
            mstrReportDBName = value
        End Set
    End Property
    Public Property FieldDisplayName() As String
        Get
            Return mstrFieldDisplayName
        End Get
        Set(ByVal value As String)
            mstrFieldDisplayName = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads; Load, CollectReport and the toolbar handlers all
    ''' dereference it.
    ''' </summary>
    Public Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Get
            Return m_objBRSelectionInfo
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            m_objBRSelectionInfo = value
        End Set

    End Property

    ''' <summary>
    ''' Audit selection used by the Report256 branch and the summary dialog; it must be set before
    ''' collecting an audit search, which reads its share wrappers.
    ''' </summary>
    Public Property ASACLInfo() As AuditInfoSelection

        Get
            Return mobjASACLInfo
        End Get

        Set(ByVal value As AuditInfoSelection)
            mobjASACLInfo = value
        End Set
    End Property
End Class
End Namespace
