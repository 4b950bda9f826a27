' Shows scheduled report tasks in a tree and a grid and lets the user open, edit or delete them.
' The tree has a root node with an empty key and one child per task. Each child is listed in
' tblScheduleMain and was confirmed by the job scheduler COM object. Tasks the scheduler no longer
' knows are removed from the tables while the tree is filled. Selecting the root fills the grid
' with one row per task; selecting a task fills it with one row per report from
' tblScheduledReports and shows a details panel. The click, edit and delete handlers share the
' selected node, the category and selection flags, and mCurrTaskSettings, so the flags must be
' loaded before the grid's link cells are used.
Option Strict Off
Option Explicit On
Imports NTFSAuditorCommon
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace ReportScheduling
Friend Class ScheduleForm
	Inherits System.Windows.Forms.Form
  Const ck_indentSize As Short = 6
  Const ck_ViewColSpacing As Short = 5
  Const ck_SpaceBetweenLabels As Short = 250
  Const ck_NewLine As String = vbCrLf
  Dim mstrReportNameShort As String
  Dim mstrReportName As String
  ''' <summary>
  ''' Set on the first Activated event so the tree and grid are built once, not every time the
  ''' window regains focus; the Load handler resets it to False.
  ''' </summary>
  Dim mblnIsLoaded As Boolean
	Dim mblnNowBuildingTreeviewInCodeAndGridReport As Boolean

	''' <summary>
	''' Reused across edits: the edit handler fills this instance, hands it to the export dialog and
	''' reads IsDirty afterwards to decide whether to reload the grid; GetTaskReports also calls
	''' Initialize on it.
	''' </summary>
	Dim mCurrTaskSettings As ScheduledTask = New ScheduledTask

  ''' <summary>
  ''' Category of the built-in task last loaded. It is set to Unknown on load and for standard
  ''' tasks, and filled through a ByRef argument for built-in ones. It picks the grid layout in
  ''' GetTaskReports and which cells act as links.
  ''' </summary>
  Dim m_reportType As PowerExportForm.ReportCategory

	Public mb_RefreshGrid As Boolean
	Public mb_RefreshTree As Boolean
	''' <summary>
	''' Becomes True once any report of the task needs criteria collected, per
	''' IsCriteriaRequiredToCollect; the edit handler passes it on as HasCustomData.
	''' </summary>
	Private mhasCustomData As Boolean

	''' <summary>
	''' Selection flags for permission-report tasks; they decide the extra grid column, the link
	''' cells and which selection the hosts dialog opens.
	''' </summary>
	Private m_bHasReportWhichRequiresHostSelection As Boolean
	Private m_bHasReportWhichRequiresUsersSelection As Boolean

  ''' <summary>
  ''' Returns the [Export Path] of the first matching tblScheduledReports row for the task. It
  ''' returns Nothing when the connection or recordset cannot be opened or no row matches. With
  ''' DISTINCT, a task whose reports use different paths still yields only the first row read.
  ''' Callers append the task name to get the folder holding that task's exports.
  ''' </summary>
  Private Function GetExportPathOfReport(ByRef p_strTaskName As String) As String
    Dim bResult As Boolean
    Dim strExportPath As String
    Dim con As Object = Nothing
    Dim rs As Object = Nothing
    bResult = False
    Dim bResult2 As Boolean = False
    strExportPath = Nothing
    Dim strTabName As String = String.Empty

    ' Back end MDB opens the schedule database by name. Back end SQL opens the single SQL database
    ' and prefixes each table with GetTableResName("Schedule").
    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      con = CreateObject("ADODB.Connection")
      bResult = NTFSAuditorCommon.mGlob.OpenConnection(con, StartupHelpers.GObj_DataHandler.DbName("Schedule"))
    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
      bResult = DatabaseHelper.OpenDBConnectionEx(con, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule"))
      strTabName = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
    End If

    If bResult Then
      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        rs = CreateObject("ADODB.Recordset")
        bResult2 = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select distinct [Export Path] from tblScheduledReports Where TaskName = " & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName), con, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
      ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
        bResult2 = mGlob.OpenRecordsetEx(con, rs, "Select distinct [Export Path] from [" & strTabName & "tblScheduledReports] Where TaskName = " & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
      End If

      If bResult2 Then
        ' Only the first row is read; with no row for the task the result stays Nothing.
        If Not rs.EOF Then
          strExportPath = CStr(rs("Export Path").value)
        End If
        ' Recordset and connection are each closed with the helper that matches the back end that
        ' opened them.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
          Call NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
        Else
          Call DatabaseHelper.CloseRecordsetEx(rs)
        End If
      End If

      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        Call NTFSAuditorCommon.mGlob.CloseConnection(con)
      Else
        Call DatabaseHelper.CloseDBConnectionEx(con)
      End If
    End If

    GetExportPathOfReport = strExportPath
  End Function

	''' <summary>
	''' Deletes the task chosen in the tree, or with the root selected, the task in the first
	''' selected grid row. After confirmation it removes the job and its rows, rebuilds the tree and
	''' reselects the root. It then replays a click so the grid shows the remaining tasks, and
	''' finally removes the task from Schedules.XML.
	''' </summary>
	Private Sub cmdDelServ_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelServ.Click
		Dim m_strTaskName As String = ""

		If Not tvwEnterprise.SelectedNode.Name = "" Then
			m_strTaskName = tvwEnterprise.SelectedNode.Text
		Else
			' With the root selected the grid is the task list built by GetReportSchedules, whose
			' column 0 holds the task name.
			If flxSchDetails.SelectedRows(0).Cells(0).Value <> "" Then
				m_strTaskName = CStr(flxSchDetails.SelectedRows(0).Cells(0).Value)
			End If
		End If

		If DatabaseHelper.ISEmpty(m_strTaskName) Then
			Exit Sub
		End If

    ' DefaultButton2 makes No the default answer, so pressing Enter does not delete.
    If MsgBox("Are you sure you want to delete the task '" & m_strTaskName & "'?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "NTFS Security Auditor") = MsgBoxResult.No Then Exit Sub


		Call DeleteTaskRecords(m_strTaskName)

		Call FillTreeWithTasks()

		' Setting SelectedNode in code raises no NodeMouseClick, so the handler is called directly
		' with a synthetic click to rebuild the task-list grid.
		tvwEnterprise.SelectedNode = tvwEnterprise.Nodes(0)
		tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
		' The node count includes the root, so a count of 1 or less means no task is left and Edit
		' and Delete are disabled.
		Call DisableTaskButtons(tvwEnterprise.GetNodeCount(True) <= 1)

    Call DatabaseHelper.RemoveFromTaskXML(mGlob.CurrentPath("Schedules.XML", True), m_strTaskName)

	End Sub

	''' <summary>
	''' Opens the export dialog for the selected task in edit mode, taking the task name from the
	''' tree or the first selected grid row as delete does. For built-in tasks it first loads the
	''' report category and the matching extra data from the schedule database. It then reads the
	''' export format, fills mCurrTaskSettings and calls MoveDataForTaskEx with "Temp".
	''' ArchiveExportForm is shown for the "Archive" format and PowerExportForm for any other.
	''' </summary>
	Private Sub cmdEditServ_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditServ.Click
		On Error GoTo ErrHandler
		Dim strTaskname As String

    If Not tvwEnterprise.SelectedNode.Name = "" Then
      strTaskname = tvwEnterprise.SelectedNode.Text
    Else
      strTaskname = CStr(flxSchDetails.SelectedRows(0).Cells(0).Value)
    End If

    My.Forms.MainForm.MessageLabel.Text = "Loading details of " & NTFSAuditorCommon.mGlob.Quotes(strTaskname) & "..."

    ' The Tag holds the first letter of the task's TaskType, set in FillTreeWithTasks; anything
    ' other than "S" is treated as built-in. Find returning no node makes the (0) index raise an
    ' error, which jumps to ErrHandler.
    If Not tvwEnterprise.Nodes.Find(strTaskname, True)(0).Tag = "S" Then 'It's a built In report...so get info about schedule properties

      ' This call fills m_reportType through its fourth argument; the selection flag arguments are
      ' left out here.
      Call DatabaseHelper.GetScheduledReportUserAndShareListSelectionProperties(strTaskname, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Schedule"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")), StartupHelpers.GObj_DataHandler.GetTableResName("Schedule"), m_reportType)
      If m_reportType = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then

        ' Domain user resource tasks only need to know whether any of their reports requires
        ' collected criteria; in this branch the selection flags keep their earlier values.
        mhasCustomData = IsCustomDataAvailable(strTaskname, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Schedule"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")), StartupHelpers.GObj_DataHandler.GetTableResName("Schedule"))

      ElseIf m_reportType = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
        ' Permission-report tasks skip the category argument and fill the users and shared-folder
        ' selection flags through the last two arguments.
        Call DatabaseHelper.GetScheduledReportUserAndShareListSelectionProperties(strTaskname, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Schedule"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")), StartupHelpers.GObj_DataHandler.GetTableResName("Schedule"), , m_bHasReportWhichRequiresUsersSelection, m_bHasReportWhichRequiresHostSelection)
      End If
    End If

    ' The property is passed ByRef, so VB writes the read format back into
    ' mCurrTaskSettings.TaskExportFormat after the call; that format later picks the dialog to
    ' show.
    Call GetTaskExportFormat(strTaskname, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Schedule"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")), mCurrTaskSettings.TaskExportFormat, StartupHelpers.GObj_DataHandler.GetTableResName("Schedule"))

    With mCurrTaskSettings
			' Called before the assignments below, so the values set in this block are what the
			' dialog receives.
			.Initialize()
      .Mode = "Edit"
			.TaskName = strTaskname


      ' Same Tag rule as above: "S" gives a standard task type, any other tag a built-in one.
      .TaskType = CType(IIf(tvwEnterprise.Nodes.Find(strTaskname, True)(0).Tag = "S", NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin), NTFSAuditorCommon.mGlob.TaskTypeEnum)


      .HasCustomData = mhasCustomData
      .HasReportRequiringSharesListSelection = m_bHasReportWhichRequiresHostSelection
      .HasReportRequiringUsersListSelection = m_bHasReportWhichRequiresUsersSelection

      .ScheduledReportCategory = m_reportType
		End With

		' Runs after the With block because it receives the settings filled there.
		Call DatabaseHelper.MoveDataForTaskEx("Temp", mCurrTaskSettings)

    If mCurrTaskSettings.TaskExportFormat = "Archive" Then
      With My.Forms.ArchiveExportForm
        .gTaskSettings = mCurrTaskSettings
        .ShowDialog()
      End With
      ' Setting the My.Forms entry to Nothing disposes the default instance, so the next edit gets
      ' a fresh form.
      My.Forms.ArchiveExportForm = Nothing
      Me.Refresh()
    Else
      With My.Forms.PowerExportForm
        .gTaskSettings = mCurrTaskSettings
        .ShowDialog()

      End With

      My.Forms.PowerExportForm = Nothing
      Me.Refresh()

    End If

    ' When the dialog left IsDirty set, the current view is refilled. Report rows are reloaded
    ' when a task node is selected, and the task list otherwise.
    If mCurrTaskSettings.IsDirty = True Then
      If Not tvwEnterprise.SelectedNode.Name = "" Then
        Call GetTaskReports()
      Else
        Call GetReportSchedules()
      End If

    End If

		Exit Sub
' Any error, including a missing node or an empty grid selection, only clears the status text and
' is logged; the user sees no message.
ErrHandler:
    My.Forms.MainForm.MessageLabel.Text = vbNullString
    Call mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "cmdEditServ_Click")
	End Sub

  Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Builds the tree and grid on the first activation only; later activations just repaint. If the
  ''' tree cannot be filled, the grid is hidden and a message names this computer. Otherwise the
  ''' root is selected, the task list is shown, and Edit and Delete are enabled only when the grid
  ''' has rows.
  ''' </summary>
  Private Sub frmSchedule_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

		On Error GoTo LoadErr

    Me.Refresh()
    If mblnIsLoaded = True Then Exit Sub
    mblnIsLoaded = True
    ' Starting with no columns makes sure GetReportSchedules defines the whole layout.
    flxSchDetails.ColumnCount = 0

    ' FillTreeWithTasks returns False only when the scheduler object cannot be created or given
    ' its handle.
    If Not FillTreeWithTasks() Then
      flxSchDetails.Visible = False

      EnsureTaskNodeSelected()

      MsgBox("Unable to load Scheduled Tasks for '" & Environ("COMPUTERNAME") & "'", MsgBoxStyle.Information, "NTFS Security Auditor")

      Exit Sub
    Else
      DatabaseHelper.EnableTreeviewTooltips(tvwEnterprise)

      If tvwEnterprise.Nodes.Count > 0 Then
        tvwEnterprise.SelectedNode = tvwEnterprise.Nodes(0)
      End If

      Call GetReportSchedules()

      Call DisableTaskButtons(flxSchDetails.RowCount = 0)

      Call EnsureTaskNodeSelected()
    End If
    Exit Sub

LoadErr:
    MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Form Activate")
  End Sub

  ''' <summary>
  ''' Resets the first-activation flag and the category and selection state, and gives the tree its
  ''' image list. Nodes without their own image key then show the "tasks" image.
  ''' </summary>
  Private Sub frmSchedule_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

    Me.lblExportedFiles.ForeColor = System.Drawing.Color.Blue

    mblnIsLoaded = False
    Me.tvwEnterprise.ImageList = Me.ReportImages
    Me.tvwEnterprise.ImageKey = "tasks"
    Me.tvwEnterprise.SelectedImageKey = "tasks"
    m_reportType = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown
    m_bHasReportWhichRequiresUsersSelection = False
    m_bHasReportWhichRequiresHostSelection = False
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

  End Sub

  ''' <summary>
  ''' Makes sure a node is selected whenever the tree has nodes, falling back to the root. Other
  ''' handlers read SelectedNode properties without checking for Nothing.
  ''' </summary>
  Private Sub EnsureTaskNodeSelected()

		If tvwEnterprise.Nodes.Count > 0 Then
      If tvwEnterprise.SelectedNode Is Nothing Then
        tvwEnterprise.SelectedNode = tvwEnterprise.Nodes(0)
      End If
      If tvwEnterprise.SelectedNode.ImageKey = "tasks" Then
      End If
    End If

	End Sub

	''' <summary>
	''' Sets up the task-list layout. Column 0 holds the task name that delete, edit and the folder
	''' link read back, and column 4 is the link that opens the exported files.
	''' </summary>
	Private Sub InitFlexSchDetails()
		With flxSchDetails
			' Clearing columns first drops any per-report layout left by GetTaskReports before the
			' new headers are set.
			.ColumnCount = 0
			.AllowUserToResizeColumns = True
			.AllowUserToResizeRows = True
			.ColumnCount = 5
			.AllowUserToAddRows = False
			.Columns(0).HeaderText = "Task Name"
			.Columns(1).HeaderText = "Run as"
			.Columns(2).HeaderText = "Schedule"
			.Columns(3).HeaderText = "Report Type"
			.Columns(4).HeaderText = "Exported Files"
			.Columns(5).HeaderText = "E-mail"
		End With
	End Sub
  ''' <summary>
  ''' Replaces the grid columns with p_ColCount columns whose headers come from p_strReportNames
  ''' split on tabs. A header may contain a CrLf to show as two lines. The caller must pass no more
  ''' headers than p_ColCount, e.g. six tab-separated headers with 6, because Columns beyond the
  ''' count raise an error. With no tree node selected, the grid is left with no columns.
  ''' </summary>
  Private Sub UpdateFlexForStandardTasks(ByRef p_strReportNames As String, ByRef p_ColCount As Short)
    Dim iLoop As Short
    Dim gvArrColumn() As String = Nothing
    Dim iScrollPos As Short

    With flxSchDetails
      .ColumnCount = 0
      If tvwEnterprise.SelectedNode Is Nothing Then Exit Sub

      .ColumnCount = p_ColCount

      gvArrColumn = p_strReportNames.Split(CChar(vbTab))
      ' Header i goes to column i; e.g. "Export Folder" + CrLf + "(Export Path\Task Name)" becomes
      ' one two-line header.
      For iLoop = 0 To gvArrColumn.GetLength(0) - 1
        .Columns(iLoop).HeaderText = gvArrColumn(iLoop)
      Next iLoop

      gvArrColumn = Nothing

      iScrollPos = 300

    End With
  End Sub

  ''' <summary>
  ''' Fills the grid with one row per report of the selected task, sorted by stored report name. It
  ''' first shows the details panel and picks a column layout from the task type and category.
  ''' Built-in report names are turned into display names through NTFSAuditorManager.Reports, and
  ''' their number is kept in the row Tag. The click handler later rebuilds the internal name from
  ''' that Tag.
  ''' </summary>
  Private Sub GetTaskReports()
    Dim nReportID As Integer
    Dim nColOffset As Short
    Dim con As Object = Nothing
    Dim oReport As Object
    Dim rs As Object = Nothing
    oReport = Nothing
    Dim strExportFolder As String
    Dim strReportName As String
    Dim strDisplayName As String
    Dim strTaskType As String
    Dim sngCaptionHeight As Single
    Dim strTabName As String = String.Empty

    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
    Call disableResizing(True)
    ' Painting of the form is suspended while columns and rows are rebuilt and released after the
    ' loop.
    Call DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32())
    mCurrTaskSettings.Initialize()

    ' Tag "S" marks a standard task; any other tag is handled as built-in.
    strTaskType = CStr(IIf(tvwEnterprise.SelectedNode.Tag = "S", "Standard", "Built-in"))

    ' Only built-in tasks have a category and selection flags stored. Standard tasks reset them so
    ' values from a previously viewed task do not choose this layout or its links.
    If strTaskType <> "Standard" Then
      Call DatabaseHelper.GetScheduledReportUserAndShareListSelectionProperties(tvwEnterprise.SelectedNode.Text, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Schedule"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")), StartupHelpers.GObj_DataHandler.GetTableResName("Schedule"), m_reportType, m_bHasReportWhichRequiresUsersSelection, m_bHasReportWhichRequiresHostSelection)
    Else
      m_reportType = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown
      m_bHasReportWhichRequiresHostSelection = False
      m_bHasReportWhichRequiresUsersSelection = False
    End If

    ' Standard and domain user resource tasks share the six-column layout with Servers/Domains in
    ' column 1.
    If m_reportType = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Or strTaskType = "Standard" Then
      Call UpdateFlexForStandardTasks("Report Name" & vbTab & "Servers/Domains" & vbTab & "Export As" & vbTab & "Export Folder" & vbCrLf & "(Export Path\Task Name)" & vbTab & "Printer" & vbTab & "E-mail", 6)
    ElseIf m_reportType = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
      ' Permission tasks get seven columns when both user and shared-folder selection apply, or
      ' six when only shared folders do.
      If m_bHasReportWhichRequiresUsersSelection And m_bHasReportWhichRequiresHostSelection Then
        Call UpdateFlexForStandardTasks("Report Name" & vbTab & "User/Group Accounts" & vbTab & "Shared Folders" & vbTab & "Export As" & vbTab & "Export Folder" & vbCrLf & "(Export Path\Task Name)" & vbTab & "Printer" & vbTab & "E-mail", 7)
      ElseIf m_bHasReportWhichRequiresHostSelection Then
        Call UpdateFlexForStandardTasks("Report Name" & vbTab & "Shared Folders" & vbTab & "Export As" & vbTab & "Export Folder" & vbCrLf & "(Export Path\Task Name)" & vbTab & "Printer" & vbTab & "E-mail", 6)
      End If
    End If

    ' Fills the details panel that the disableResizing(True) call above made visible.
    Call LoadTaskProperties(tvwEnterprise.SelectedNode.Text)

    mhasCustomData = False
    If strTaskType <> "Standard" Then
      ' The Reports object is needed only for built-in tasks, whose stored names are internal
      ' identifiers that must be resolved to display names.
      oReport = New NTFSAuditorManager.Reports
    End If

    ' nColOffset moves the export, printer and e-mail cells one column right when the extra
    ' User/Group Accounts column is present.
    nColOffset = 0

    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      con = CreateObject("ADODB.Connection")
      rs = CreateObject("ADODB.Recordset")
      Call NTFSAuditorCommon.mGlob.OpenConnection(con, StartupHelpers.GObj_DataHandler.DbName("Schedule"))
      Call NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer],[Email],[To Address] from [tblScheduledReports] where taskname=" & NTFSAuditorCommon.mGlob.Quotes(tvwEnterprise.SelectedNode.Text) & " order by [Report Name]", con, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
      If DatabaseHelper.OpenDBConnectionEx(con, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")) = True Then
        strTabName = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
        Call mGlob.OpenRecordsetEx(con, rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer],[Email],[To Address] from [" & strTabName & "tblScheduledReports] where taskname=" & NTFSAuditorCommon.mGlob.Quotes(tvwEnterprise.SelectedNode.Text) & " order by [Report Name]")
      End If
    End If

    Do While Not rs.EOF
      With flxSchDetails
        sngCaptionHeight = 0
        ' Each recordset row appends one grid row; RowCount - 1 is the index of that new row for
        ' every cell set below.
        .RowCount = .RowCount + 1
        lblCaption.Text = ""
        lblCaption.Height = CInt(VB6.TwipsToPixelsY(15))
        lblCaption.Width = CInt(VB6.TwipsToPixelsX(15))

        If strTaskType = "Standard" Then
          strDisplayName = DatabaseHelper.Nvl(rs("Report Name").value, "")
          strReportName = strDisplayName
        Else
          ' Built-in names have the form "Report" plus a number, e.g. "Report12" gives nReportID
          ' 12, stored in the row Tag.
          strReportName = rs("Report Name").Value
          strDisplayName = oReport.GetReportName(strReportName)
          ' Once any report needs criteria collected the flag stays True and later rows skip the
          ' check.
          If Not mhasCustomData Then
            mhasCustomData = oReport.IsCriteriaRequiredToCollect(strReportName)
          End If
          nReportID = CInt(Replace(rs("Report Name").value, "Report", ""))
          .Rows(.RowCount - 1).Tag = nReportID
        End If

        lblCaption.Width = .Columns(0).Width
        lblCaption.Height = CInt(VB6.TwipsToPixelsY(15))
        lblCaption.Text = strDisplayName
        sngCaptionHeight = CSng(VB6.PixelsToTwipsY(lblCaption.Height))

        If strTaskType = "Standard" Then
          ' Standard task reports are stored under internal tab names and shown converted; the
          ' click handler converts them back with GetInternalTabNameFromDisplayTabName.
          strDisplayName = DatabaseHelper.GetDisplayTabNameFromInternalTabName(strDisplayName)
        End If

        .Rows(.RowCount - 1).Cells(0).Value = strDisplayName
        ' Column 1 is a link cell: CellMouseMove shows a hand cursor over it and CellContentClick
        ' then opens the selection dialog.
        .Rows(.RowCount - 1).Cells(1).Value = "Click here to view"
        .Rows(.RowCount - 1).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
        .Rows(.RowCount - 1).Cells(1).Style.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Underline)

        ' When user selection is required, column 1 links to accounts and column 2 becomes a
        ' second link for shared folders. The later cells then shift right by one, e.g. the export
        ' format lands in column 3 instead of 2.
        If m_reportType = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
          If m_bHasReportWhichRequiresUsersSelection Then
            .Rows(.RowCount - 1).Cells(2).Value = "Click here to view"
            .CurrentCell = .Rows(.RowCount - 1).Cells(2)
            .CurrentCell.Style.ForeColor = System.Drawing.Color.Blue
            .Rows(.RowCount - 1).Cells(2).Style.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Underline)
            nColOffset = 1
          ElseIf m_bHasReportWhichRequiresHostSelection Then
            nColOffset = 0
          End If
        End If

        ' Export, print and e-mail cells are filled only when their flag is "Y" in either case;
        ' otherwise they stay empty.
        If UCase(rs("export").value) = "Y" Then
          .Rows(.RowCount - 1).Cells(2 + nColOffset).Value = rs("export format").value
          ' A backslash is added only when the path lacks one, so "C:\Out" and "C:\Out\" both give
          ' "C:\Out\Weekly" for a task named Weekly.
          If VB.Right(rs("Export Path").value, 1) <> "\" Then
            strExportFolder = rs("Export Path").value & "\" & tvwEnterprise.SelectedNode.Text
          Else
            strExportFolder = rs("Export Path").value & tvwEnterprise.SelectedNode.Text
          End If
          .Rows(.RowCount - 1).Cells(3 + nColOffset).Value = strExportFolder
        End If

        If UCase(rs("print").value) = "Y" Then
          .Rows(.RowCount - 1).Cells(4 + nColOffset).Value = DatabaseHelper.Nvl(rs("printer").value, "")
        End If

        If UCase(rs("Email").value) = "Y" Then
          .Rows(.RowCount - 1).Cells(5 + nColOffset).Value = DatabaseHelper.Nvl(rs("To Address").value, "")
        End If
      End With
      Call rs.MoveNext()
    Loop

    ' Releases the painting lock taken at the start of this method.
    DatabaseHelper.LockWindowUpdate(0)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    oReport = Nothing

    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      Call NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
      Call NTFSAuditorCommon.mGlob.CloseConnection(con)
    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
      Call DatabaseHelper.CloseRecordsetEx(rs)
      Call DatabaseHelper.CloseDBConnectionEx(con)
    End If
  End Sub

  ''' <summary>
  ''' Fills the grid with one row per tblScheduleMain task that the job scheduler can still open.
  ''' Each row holds the name, run-as account, first schedule string, task type and an
  ''' exported-files link in column 4. Tasks the scheduler cannot return are skipped without
  ''' logging. With On Error Resume Next a failing step falls through, so a row can be added with
  ''' some cells empty.
  ''' </summary>
  Private Sub GetReportSchedules()
    On Error Resume Next

    Dim blnTaskFound As Boolean
    Dim nStartPOS As Short
    Dim job As Object
    Dim m_oSchedule As Object = Nothing
    job = Nothing
    Dim conTemp As Object = Nothing
    Dim rsTemp As Object = Nothing
    Dim strTempReportName As String
    Dim strTabName As String
    Dim strRunAs As String
    Dim strSchedule As String
    Dim strTaskName As String
    Dim varSchedules As Object
    Dim clsSchedule As Object = Nothing
    varSchedules = Nothing

    strTabName = String.Empty

    flxSchDetails.ColumnCount = 0

    InitFlexSchDetails()

    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

    ' Hides the task details panel and stretches the grid up to the tree's top, since no single
    ' task is shown.
    Call disableResizing(False)

    Call DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32())

    Err.Clear()

    m_oSchedule = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
    m_oSchedule.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

    ' If the scheduler object cannot be created or configured, the error is logged and no task is
    ' read.
    If Err.Number <> 0 Then
      Call mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "FillTreeWithTasks - retrieve RunAs")
      Exit Sub
    End If

    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      conTemp = CreateObject("ADODB.Connection")
      rsTemp = CreateObject("ADODB.Recordset")
      Call NTFSAuditorCommon.mGlob.OpenConnection(conTemp, StartupHelpers.GObj_DataHandler.DbName("Schedule"))
      Call NTFSAuditorCommon.mGlob.OpenRecordSet(rsTemp, "Select * From tblScheduleMain", conTemp, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
      If DatabaseHelper.OpenDBConnectionEx(conTemp, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")) = True Then
        strTabName = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
        Call mGlob.OpenRecordsetEx(conTemp, rsTemp, "Select * From [" & strTabName & "tblScheduleMain]")
      End If
    End If

    My.Forms.MainForm.MessageLabel.Text = "Searcing for scheduled Jobs..."

    Do While Not rsTemp.EOF
      Err.Clear()
      blnTaskFound = False
      strRunAs = vbNullString

      ' Job raises an error for a name the scheduler no longer has; under Resume Next this shows
      ' up in Err.Number and the row is skipped.
      job = m_oSchedule.Job(rsTemp("TaskName").value)

      If Err.Number <> 0 Then
        'this happens when the task is deleted from the 'Tasks' folder and only '\tblScheduleMain' entry is left !
        Err.Clear()
      Else
        strTaskName = rsTemp("TaskName").Value
        ' A failure reading Account is logged, but the row is still added with an empty run-as
        ' value.
        strRunAs = job.Account

        If Err.Number <> 0 Then
          Call mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "LoadTaskDetails")
        End If

        varSchedules = job.GetSchedules(clsSchedule)
        ' Only the first schedule string returned for the job is shown.
        strSchedule = varSchedules(0)

        With flxSchDetails
          .RowCount = .RowCount + 1
          .Rows(.RowCount - 1).Cells(0).Value = strTaskName
          .Rows(.RowCount - 1).Cells(1).Value = strRunAs
          lblCaption.Text = String.Empty
          lblCaption.Height = 15
          lblCaption.Width = .Columns(3).Width
          lblCaption.Text = strSchedule
          .Rows(.RowCount - 1).Cells(2).Value = strSchedule
          ' TaskType is shown with " Report" appended, e.g. "Standard" gives "Standard Report".
          .Rows(.RowCount - 1).Cells(3).Value = rsTemp("TaskType").Value & " Report"
          .Rows(.RowCount - 1).Cells(4).Value = ("Click here to view")

          ' Making the cell current lets its link style be set through CurrentCell; row 0 is
          ' selected again after the loop.
          .CurrentCell = .Rows(.RowCount - 1).Cells(4)
          .CurrentCell.Style.ForeColor = Color.Blue
          .CurrentCell.Style.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, Drawing.FontStyle.Underline)

        End With
        strTempReportName = ""
        strSchedule = ""
        nStartPOS = 0
      End If
      Call rsTemp.MoveNext()
    Loop

    My.Forms.MainForm.MessageLabel.Text = ""

    ' Selecting the first row gives delete and edit, which read SelectedRows(0), a task when the
    ' root is chosen.
    If flxSchDetails.RowCount >= 1 Then
      flxSchDetails.Rows(0).Selected = True
    End If
    DatabaseHelper.LockWindowUpdate(0)

    Me.Cursor = System.Windows.Forms.Cursors.Default

    Call DisableTaskButtons(flxSchDetails.RowCount = 0)

    m_oSchedule = Nothing
    job = Nothing
    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      Call NTFSAuditorCommon.mGlob.CloseRecordset(rsTemp, True)
      Call NTFSAuditorCommon.mGlob.CloseConnection(conTemp)
    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
      Call DatabaseHelper.CloseRecordsetEx(rsTemp)
      Call DatabaseHelper.CloseDBConnectionEx(conTemp)
    End If

  End Sub
  ''' <summary>
  ''' Rebuilds the tree with a root node and one child per tblScheduleMain row whose task the job
  ''' scheduler can open. For rows whose task is missing from the scheduler, the rows under that
  ''' task name are deleted from the main, report and schedule tables. Returns False only when the
  ''' scheduler object cannot be created or given its handle; database errors pass silently under On
  ''' Error Resume Next.
  ''' </summary>
  Private Function FillTreeWithTasks() As Boolean
    On Error Resume Next

    Dim varSchedules As Object
    Dim m_oSchedule As Object
		Dim con As Object = Nothing
		Dim loTask As Object
		Dim dtrJobs As Object = Nothing
		Dim lParentNode As Object
		Dim rsTblScheduleMain As String = String.Empty

		' Painting is suspended while the tree is cleared and refilled, and released on both exit
		' paths.
		Call DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32())

		FillTreeWithTasks = True
		Err.Clear()
		m_oSchedule = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
		m_oSchedule.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
		If Err.Number <> 0 Then
			DatabaseHelper.LockWindowUpdate(0)
			FillTreeWithTasks = False
			Call mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "FillTreeWithTasks1")
			Exit Function
		End If

		' Clearing drops the selection, so callers reselect a node after this method.
		tvwEnterprise.Nodes.Clear()

		' The root is added with an empty key, so its Name is empty; handlers test Name = "" to
		' tell it from task nodes, which are keyed by task name.
		lParentNode = tvwEnterprise.Nodes.Add("", "Scheduled Tasks", "tasks") 'INSERTS PARENT NODE

		'get tasks from tblSchedule, Part of SQL Server implementation
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			con = CreateObject("ADODB.Connection")
			dtrJobs = CreateObject("ADODB.Recordset")
			Call NTFSAuditorCommon.mGlob.OpenConnection(con, StartupHelpers.GObj_DataHandler.DbName("Schedule"))
			Call NTFSAuditorCommon.mGlob.OpenRecordSet(dtrJobs, "Select * From tblScheduleMain", con, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
		ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

			If DatabaseHelper.OpenDBConnectionEx(con, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")) = True Then
				rsTblScheduleMain = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")

				Call mGlob.OpenRecordsetEx(con, dtrJobs, "Select * From [" & rsTblScheduleMain & "tblScheduleMain]")
			End If
		End If

		My.Forms.MainForm.MessageLabel.Text = "Searcing for scheduled Jobs..."
		While Not dtrJobs.EOF
			Err.Clear()
			'------------------------------------------------------------------
			'INITIALIZE THE RESPECTIVE JOB
			'note that TaskName of jobs in [tblScheduleMain] & 'Scheduled Task Folder' may not be the same as the reports are deleted
			'from the 'Scheduled Tasks' folder.
			varSchedules = m_oSchedule.Job(dtrJobs("TaskName").value)
			' An error from Job means the scheduler has no job under this name, so the task's rows
			' are purged instead of shown.
			If Err.Number <> 0 Then 'means job is missing from 'Scheduled Tasks' Folder
				If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
					Call NTFSAuditorCommon.mGlob.Zap("tblScheduleMain", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(dtrJobs("TaskName")))

					Call NTFSAuditorCommon.mGlob.Zap("tblScheduleReports", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(dtrJobs("TaskName")))

					Call NTFSAuditorCommon.mGlob.Zap("tblSchedules", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(dtrJobs("TaskName").Value))

				ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
					' The SQL back end deletes from the same tables with an Info prefix, in the
					' database whose name ends with this computer's name.
					Call DatabaseHelper.ZapSQLTable("[InfotblScheduleMain]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(dtrJobs("TaskName")))
					Call DatabaseHelper.ZapSQLTable("[InfotblScheduleReports]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(dtrJobs("TaskName")))
					Call DatabaseHelper.ZapSQLTable("[InfotblSchedules]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(dtrJobs("TaskName").Value))

				End If
			Else
				'------------------------------------------------------------------
				Err.Clear()
				' Key and text are both the trimmed task name, so Find by name and the node's Text
				' both return the task name.
				loTask = lParentNode.Nodes.Add(Trim(dtrJobs("TaskName").Value), Trim(dtrJobs("TaskName").Value), "task", "task") 'INSERTS TASK,SUBNODE

				If Err.Number <> 0 Then
					Call mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "FillTreeWithTasks-2")
				End If
				' Only the first letter of TaskType is kept, e.g. "Standard" gives "S" and
				' "Built-in" gives "B"; the grid click handler tests for "B".
				loTask.Tag = VB.Left(dtrJobs("TaskType").Value, 1) 'to represent 'built-in or 'standard' report.
			End If
			'---------------------------------------------------------------------------------------------------------
			dtrJobs.MoveNext()
		End While
		' Expands the root so the task nodes are visible right away.
		If tvwEnterprise.Nodes.Count > 0 Then
			tvwEnterprise.Nodes.Item(0).Expand()
		End If

		varSchedules = Nothing
		m_oSchedule = Nothing
		DatabaseHelper.LockWindowUpdate(0)
		My.Forms.MainForm.MessageLabel.Text = ""

	End Function

  ''' <summary>
  ''' Deletes the scheduler job first and discards any error, so the database rows are removed even
  ''' when the job is already gone. It then deletes every row for the task name from the schedule,
  ''' report, criteria, host, shared-folder, account and option tables of the active back end. Under
  ''' On Error Resume Next, one failing delete does not stop the ones after it.
  ''' </summary>
  Private Sub DeleteTaskRecords(ByRef p_strTaskName As String)
    On Error Resume Next
    Dim scheduler As Object
    With flxSchDetails
      scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")

      scheduler.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

      scheduler.DeleteTask(p_strTaskName)

      If Err.Number <> 0 Then
        Err.Clear()
      End If

      scheduler = Nothing
      ' MDB tables are deleted through the file named by CurrentPath("ARKInfo.src"); the SQL
      ' branch uses the same tables with an Info prefix.
      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        Call NTFSAuditorCommon.mGlob.Zap("tblScheduleMain", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call NTFSAuditorCommon.mGlob.Zap("tblSchedules", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call NTFSAuditorCommon.mGlob.Zap("tblScheduledReports", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call NTFSAuditorCommon.mGlob.Zap("tblCriteria1", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call NTFSAuditorCommon.mGlob.Zap("tblCriteria2", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call NTFSAuditorCommon.mGlob.Zap("tblDomScanOption", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call NTFSAuditorCommon.mGlob.Zap("tblDomSummaryHostsList", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call NTFSAuditorCommon.mGlob.Zap("tblHostsListForObjectEnum", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call NTFSAuditorCommon.mGlob.Zap("tblSharedFoldersList", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call NTFSAuditorCommon.mGlob.Zap("tblAccountsList", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call NTFSAuditorCommon.mGlob.Zap("tblDomainScanOption", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call NTFSAuditorCommon.mGlob.Zap("tblDomainSummaryHostsList", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call NTFSAuditorCommon.mGlob.Zap("tblFolderPermReportLevelOptions", mGlob.CurrentPath("ARKInfo.src", True), "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

      Else
        Call DatabaseHelper.ZapSQLTable("[InfotblScheduleMain]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call DatabaseHelper.ZapSQLTable("[InfotblSchedules]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call DatabaseHelper.ZapSQLTable("[InfotblScheduledReports]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call DatabaseHelper.ZapSQLTable("[InfotblCriteria1]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call DatabaseHelper.ZapSQLTable("[InfotblCriteria2]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call DatabaseHelper.ZapSQLTable("[InfotblDomScanOption]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call DatabaseHelper.ZapSQLTable("[InfotblDomSummaryHostsList]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call DatabaseHelper.ZapSQLTable("[InfotblHostsListForObjectEnum]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call DatabaseHelper.ZapSQLTable("[InfotblSharedFoldersList]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call DatabaseHelper.ZapSQLTable("[InfotblAccountsList]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

        Call DatabaseHelper.ZapSQLTable("[InfotblDomainScanOption]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))
        Call DatabaseHelper.ZapSQLTable("[InfotblDomainSummaryHostsList]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

      End If

      ' The grid still contains the task being deleted, so a row count of 1 or less means no task
      ' is left.
      Call DisableTaskButtons(flxSchDetails.RowCount <= 1)
    End With
    scheduler = Nothing
  End Sub

  ''' <summary>
  ''' Edit and Delete are always switched together; calling without an argument disables both.
  ''' </summary>
  Private Sub DisableTaskButtons(Optional ByVal p_bDisable As Boolean = True)
		cmdEditServ.Enabled = Not p_bDisable
		cmdDelServ.Enabled = Not p_bDisable
	End Sub

  ''' <summary>
  ''' Opens the folder the selected task exports to: the task's export path from the database plus
  ''' the task name, the same folder shown in the Export Folder column.
  ''' </summary>
  Private Sub lblExportedFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblExportedFiles.Click
    Dim strExportFolder As String
    strExportFolder = GetExportPathOfReport(tvwEnterprise.SelectedNode.Text)

    If VB.Right(strExportFolder, 1) <> "\" Then
      strExportFolder = strExportFolder & "\" & tvwEnterprise.SelectedNode.Text
    Else
      strExportFolder &= tvwEnterprise.SelectedNode.Text
    End If

    Call OpenExportFolder(strExportFolder)
  End Sub

  ''' <summary>
  ''' Dir with Hidden and Directory returns an empty string when the folder does not exist, so the
  ''' user is told the task may not have run yet. Otherwise the folder is opened through the shell
  ''' with Process.Start. Any error raised on the way is logged and reported as an unavailable
  ''' location.
  ''' </summary>
  Private Sub OpenExportFolder(ByRef p_strExportFolder As String)

    On Error GoTo EndGetParentNode

    If Len(Dir(p_strExportFolder, FileAttribute.Hidden Or FileAttribute.Directory)) = 0 Then
      Me.lblExportedFiles.Cursor = System.Windows.Forms.Cursors.Default
      MsgBox("Unable to locate the export directory:" & vbCrLf & p_strExportFolder & vbCrLf & "The task may not have run yet.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")

      lblExportedFiles.Cursor = System.Windows.Forms.Cursors.Default

    Else
      System.Diagnostics.Process.Start(p_strExportFolder)

    End If

    Exit Sub

EndGetParentNode:
    Dim nErrNumber As Integer
    Dim strErrDesc As String

    nErrNumber = Err.Number
    strErrDesc = Err.Description

    Call mGlob.WriteToLog(nErrNumber, strErrDesc, "frmSchedule", "OpenExportFolder")

    MsgBox("The export folder " & NTFSAuditorCommon.mGlob.Quotes(p_strExportFolder) & " refers to a location that is unavailable.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
  End Sub

  ''' <summary>
  ''' A click on a task node, whose Name is not empty, lists its reports and shows the details
  ''' panel; a click on the root lists all tasks. The node is made the selection first because both
  ''' fill methods read SelectedNode. The delete handler also calls this method with a synthetic
  ''' click.
  ''' </summary>
  Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick

    Dim tn As System.Windows.Forms.TreeNode

    tn = eventArgs.Node

    tvwEnterprise.SelectedNode = tn

    If Not tn.Name = "" Then
      GetTaskReports()
    Else
      GetReportSchedules()
    End If


    EnsureTaskNodeSelected()


  End Sub
  '
  Private Sub disableResizing(ByRef p_bdisable As Boolean)
    ' Passing True shows the task details frame and places the grid below it, while False hides
    ' the frame and lifts the grid to the tree's top. In both cases the grid ends 3 pixels above
    ' LineSep1.
    With flxSchDetails
      Call DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32())
      fraTaskDesc.Visible = (p_bdisable)
      If p_bdisable Then
        .Top = fraTaskDesc.Height + 3
        .Height = LineSep1.Top - .Top - 3
      Else
        .Top = tvwEnterprise.Top
        .Height = LineSep1.Top - .Top - 3
      End If
      Call DatabaseHelper.LockWindowUpdate(0)
      Me.Refresh()

    End With

  End Sub

  ''' <summary>
  ''' Fills the details panel with the passed task name, and with "Standard Report" or "Built-in
  ''' Report" from the selected node's Tag. When the scheduler can return the job, it also shows the
  ''' job's first schedule string and run-as account. If the job lookup fails, the schedule and
  ''' account controls keep their previous text.
  ''' </summary>
  Private Sub LoadTaskProperties(ByRef p_strReportNames As String)
    Dim varSchedules As Object
    Dim g_oScheduleTask As Object
    Dim clsSchedule As Object
    Dim vScheduleArg As Object = Nothing
    clsSchedule = Nothing

    On Error Resume Next

    g_oScheduleTask = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
    g_oScheduleTask.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
    ' Stops before touching the panel when the scheduler object cannot be created or configured.
    If Err.Number <> 0 Then
      Call mGlob.WriteToLog(Err.Number, Err.Description, "frmSchedule", "LoadTaskProperties")

      Exit Sub
    End If
    lblTaskName.Text = p_strReportNames

    lblReportType.Text = CStr(IIf(tvwEnterprise.SelectedNode.Tag = ("S"), "Standard Report", "Built-in Report"))

    varSchedules = g_oScheduleTask.Job(p_strReportNames)
    ' Job raises an error for an unknown task; Resume Next lets Err.Number decide whether the
    ' schedule fields are read.
    If Err.Number = 0 Then
      clsSchedule = varSchedules.GetSchedules(vScheduleArg)
      txtSchedule.Text = clsSchedule(0)
      lblRunAs.Text = varSchedules.Account
    End If

    g_oScheduleTask = Nothing
    varSchedules = Nothing
  End Sub

  ''' <summary>
  ''' Returns True when any report of the task needs criteria collected, stopping at the first such
  ''' report. It opens its own connection from the passed connection name; the table prefix is used
  ''' only on the SQL back end. It returns False when the connection or query fails or no report
  ''' needs criteria.
  ''' </summary>
  Private Function IsCustomDataAvailable(ByRef p_strTaskName As String, ByRef p_strADOConnectionString As String, ByVal p_strResBasedTableName As String) As Boolean
    Dim BHasDomUsrResReports As Boolean
    Dim bResult As Boolean
    Dim con As Object = Nothing
    Dim oReport As Object
    Dim rs As Object = Nothing
    Dim bResult2 As Boolean

    bResult = False
    bResult2 = False

    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      con = CreateObject("ADODB.Connection")
      bResult = NTFSAuditorCommon.mGlob.OpenConnection(con, p_strADOConnectionString)
    Else
      bResult = DatabaseHelper.OpenDBConnectionEx(con, p_strADOConnectionString)

    End If

    If bResult = True Then

      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        rs = CreateObject("ADODB.Recordset")
        bResult2 = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [tblScheduledReports] where taskname=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName) & " order by [Report Name]", con, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)

      Else
        bResult2 = mGlob.OpenRecordsetEx(con, rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [" & p_strResBasedTableName & "tblScheduledReports] where taskname=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName) & " order by [Report Name]")

      End If

      If bResult2 = True Then
        oReport = New NTFSAuditorManager.Reports

        BHasDomUsrResReports = False
        ' Exits on the first report that needs criteria, e.g. with three reports where the second
        ' needs it, the third is never checked.
        Do While (Not rs.EOF)
          BHasDomUsrResReports = oReport.IsCriteriaRequiredToCollect(rs("Report Name").value)
          If BHasDomUsrResReports Then
            Exit Do
          End If
          Call rs.MoveNext()
        Loop

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
          Call NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
        Else
          Call DatabaseHelper.CloseRecordsetEx(rs)

        End If
        IsCustomDataAvailable = BHasDomUsrResReports
      End If

      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        Call NTFSAuditorCommon.mGlob.CloseConnection(con)
      Else
        Call DatabaseHelper.CloseDBConnectionEx(con)
      End If

    End If
    oReport = Nothing
  End Function
  ''' <summary>
  ''' Writes the [Export Format] of the first report row for the task into p_strExportTaskFormat.
  ''' The edit handler passes mCurrTaskSettings.TaskExportFormat here, and the value is left as it
  ''' was when the connection or query fails.
  ''' </summary>
  Private Function GetTaskExportFormat(ByRef p_strTaskName As String, ByRef p_strADOConnectionString As String, ByRef p_strExportTaskFormat As String, ByVal p_strResBasedTableName As String) As Boolean
    Dim bResult As Boolean
    Dim con As Object = Nothing
    Dim oReport As Object
    Dim rs As Object = Nothing
    Dim bResult2 As Boolean

    bResult = False
    bResult2 = False

    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      con = CreateObject("ADODB.Connection")
      bResult = NTFSAuditorCommon.mGlob.OpenConnection(con, p_strADOConnectionString)
    Else
      bResult = DatabaseHelper.OpenDBConnectionEx(con, p_strADOConnectionString)

    End If


    If bResult = True Then


      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        rs = CreateObject("ADODB.Recordset")

        bResult2 = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select [Export Format] from [tblScheduledReports] where taskname=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName), con, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)

      Else
        bResult2 = mGlob.OpenRecordsetEx(con, rs, "Select [Export Format] from [" & p_strResBasedTableName & "tblScheduledReports] where taskname=" & NTFSAuditorCommon.mGlob.Quotes(p_strTaskName))

      End If
      If bResult2 = True Then

        p_strExportTaskFormat = CStr(rs("Export Format").value)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
          Call NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)

        Else
          Call DatabaseHelper.CloseRecordsetEx(rs)
        End If


      End If

      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        Call NTFSAuditorCommon.mGlob.CloseConnection(con)
      Else
        Call DatabaseHelper.CloseDBConnectionEx(con)
      End If
    End If
    oReport = Nothing
  End Function

  ''' <summary>
  ''' Handles link clicks in the grid. With the root selected, a click in column 4 opens the
  ''' exported-files folder of that row's task. With a task selected, a click made while
  ''' CellMouseMove showed the hand cursor opens ReportHostsForm for the clicked report. The form's
  ''' action depends on the task type, the column and the selection flags.
  ''' </summary>
  Private Sub flxSchDetails_CellContentClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles flxSchDetails.CellContentClick

    Dim strExportPath As String
    Dim strInternalRptName As String

    If eventArgs.RowIndex >= 0 Then
      ' Only the root node was added with image key "tasks"; task nodes use "task".
      If tvwEnterprise.SelectedNode.ImageKey = "tasks" Then

        If eventArgs.ColumnIndex = 4 Then
          Dim strSelectedRptName As String = CStr(flxSchDetails.Rows(eventArgs.RowIndex).Cells(0).Value)
          strExportPath = GetExportPathOfReport(strSelectedRptName)
          ' An empty or failed path lookup opens nothing.
          If Len(Trim(strExportPath)) > 0 Then

            If VB.Right(strExportPath, 1) <> "\" Then
              strExportPath = strExportPath & "\" & strSelectedRptName
            Else
              strExportPath = strExportPath & strSelectedRptName
            End If

            Call OpenExportFolder(strExportPath)
          End If
        End If

      Else
        ' The hand cursor is set by CellMouseMove only over link cells, so it decides whether this
        ' click opens the dialog.
        If flxSchDetails.Cursor = System.Windows.Forms.Cursors.Hand Then
          If tvwEnterprise.SelectedNode.Tag = ("B") Then

            ' The row Tag holds the report number, e.g. a Tag of 12 rebuilds "Report12".
            strInternalRptName = "Report" & flxSchDetails.CurrentRow.Tag

            ' With both selections present, column 1 opens account selection and column 2
            ' shared-folder selection. With only shared folders required, the link opens
            ' shared-folder selection.
            If m_bHasReportWhichRequiresUsersSelection Then
              If eventArgs.ColumnIndex = 1 Then
                My.Forms.ReportHostsForm.gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
              ElseIf eventArgs.ColumnIndex = 2 Then
                My.Forms.ReportHostsForm.gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
              End If
            ElseIf m_bHasReportWhichRequiresHostSelection Then
              My.Forms.ReportHostsForm.gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
            End If
          Else
            ' Standard reports are shown by display name, which is turned back into the internal
            ' tab name the dialog expects.
            strInternalRptName = CStr(flxSchDetails.CurrentRow.Cells(0).Value)
            strInternalRptName = DatabaseHelper.GetInternalTabNameFromDisplayTabName(strInternalRptName)
            My.Forms.ReportHostsForm.gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection

          End If

          My.Forms.ReportHostsForm.gstrReportID = strInternalRptName

          My.Forms.ReportHostsForm.gblnIsForSchdule = False
          My.Forms.ReportHostsForm.gTaskType = CType(IIf(tvwEnterprise.SelectedNode.Tag = "S", NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin), NTFSAuditorCommon.mGlob.TaskTypeEnum)
          My.Forms.ReportHostsForm.gstrReportTitle = CStr(flxSchDetails.CurrentRow.Cells(0).Value)
          My.Forms.ReportHostsForm.gstrTaskName = tvwEnterprise.SelectedNode.Text
          Call My.Forms.ReportHostsForm.ShowDialog(Me)
          ' Setting the default instance to Nothing disposes it, so the next click opens a fresh
          ' dialog.
          My.Forms.ReportHostsForm = Nothing
        End If
      End If
    End If

  End Sub
  ''' <summary>
  ''' Sets a hand cursor over cells that act as links, which CellContentClick then treats as
  ''' clickable. Those cells are column 4 in the task list, column 1 for a task's reports, and
  ''' column 2 as well for permission tasks needing user selection. RowIndex -1 is the header row,
  ''' which never gets the hand, and the tooltip is cleared on every move.
  ''' </summary>
  Private Sub flxSchDetails_CellMouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles flxSchDetails.CellMouseMove
    On Error Resume Next

    Dim objGraphics As System.Drawing.Graphics

    objGraphics = Me.flxSchDetails.CreateGraphics()
    Call ToolTip1.SetToolTip(flxSchDetails, String.Empty)


    With flxSchDetails

      ' A selected root means the grid is the task list, whose only link is column 4.
      If tvwEnterprise.Nodes(0).IsSelected = True Then
        If eventArgs.ColumnIndex = 4 And eventArgs.RowIndex <> -1 Then
          .Cursor = System.Windows.Forms.Cursors.Hand
        Else
          .Cursor = Cursors.Default
        End If

      Else
        ' Column 1 is a link for every task's report rows, whether it shows servers, accounts or
        ' shared folders.
        If eventArgs.ColumnIndex = 1 And eventArgs.RowIndex <> -1 Then
          .Cursor = Cursors.Hand
        ElseIf eventArgs.ColumnIndex = 2 And eventArgs.RowIndex <> -1 Then
          .Cursor = Cursors.Default
          If m_reportType = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
            If m_bHasReportWhichRequiresUsersSelection = True Then
              .Cursor = Cursors.Hand
            End If
          End If
        Else
          .Cursor = Cursors.Default

        End If
      End If
    End With
    objGraphics.Dispose()
    Err.Clear()
    Exit Sub

  End Sub
End Class
End Namespace
