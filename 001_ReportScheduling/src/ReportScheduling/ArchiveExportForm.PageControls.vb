Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAUDITOR

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form

    Public WithEvents UDWeek As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMin As System.Windows.Forms.NumericUpDown
    Public WithEvents UDDay As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
    Public WithEvents DtpOnce As System.Windows.Forms.DateTimePicker
    Public WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    Public WithEvents grdDomains As System.Windows.Forms.DataGridView
    Public WithEvents grdServers As System.Windows.Forms.DataGridView
    Public WithEvents grdSummary As System.Windows.Forms.DataGridView
    Public WithEvents tvwReports As System.Windows.Forms.TreeView
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Public WithEvents dgAccountList As System.Windows.Forms.DataGridView
    Public WithEvents OptExportType5 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType4 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType1 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType2 As System.Windows.Forms.RadioButton
    Public WithEvents OptExportType3 As System.Windows.Forms.RadioButton
    Public WithEvents ChkPrint As System.Windows.Forms.CheckBox
    Public WithEvents cboPrinters As System.Windows.Forms.ComboBox
    Public WithEvents lblPrinter As System.Windows.Forms.Label

	Private WithEvents mobjProcessingDialog As NTFSAuditorDomainScanner.ProcessingDialog
	
	Public Property SelectedBuiltinReportName() As String
    '-----------------------------------------------------------
    'Purpose:  Indicates the selected builtin report type
    '-----------------------------------------------------------

        Get  'Get report name
            ' The builtin report name is stored in the same field as the current report category.
            Return _currentReportCategory
        End Get

        Set(ByVal Value As String)
            _currentReportCategory = Value
        End Set

    End Property

    '  PURPOSE:  Sets the appearance of GrdSummary grid when the wizard page is called
    Private Sub InitSummaryColumns()
        Dim com As DataGridView = grdSummary
        With com
            ' Setting the count to 0 first drops the existing columns, so repeat calls rebuild
            ' exactly four fresh columns.
            .ColumnCount = 0
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .ColumnCount = 4
            .Columns(0).HeaderText = "Report Name"
            .Columns(1).HeaderText = "Servers/Domains"
            .Columns(2).HeaderText = "Export As"
            .Columns(3).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
        End With
        ' This only releases the local reference. The grid keeps its settings.
        com = Nothing
    End Sub
    Private Sub OnRefreshTriggered(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboday.SelectedIndexChanged
        UpdateScheduleSummary()
    End Sub
    Private Sub OnRefreshHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWeek.SelectedIndexChanged
        UpdateScheduleSummary()
    End Sub
    Private Sub OnReportCategoryChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboReportCategory.SelectedIndexChanged
        Dim index As Short
        lblAction.Text = ""
        lblDescription.Text = ""
        lblInfo.Text = ""
        'The selected index of treeview wil vary based on the report type selected. Hence using only treeview node index
        index = CShort(VB6.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex))
        If index = 1 Then 'user needs a builtin report
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_totalSteps)
            UpdateActionLabel2()
            UpdateDescriptionLabel()
            LoadReportTree(index, True, "unchecked")
            If Not DatabaseHelper.ISEmpty(SelectedBuiltinReportName) Then
                Dim nodereportName As TreeNode
                ' Find returns an empty array when no node has this name as its key, so index 0
                ' throws. The name must match a node that LoadReportTree just loaded.
                nodereportName = tvwReports.Nodes.Find(SelectedBuiltinReportName, True)(0)
                tvwReports.SelectedNode = nodereportName
            End If
            ' Builtin reports hide the tree selection when the tree loses focus. Custom reports
            ' keep it visible.
            tvwReports.HideSelection = True
        ElseIf index = 2 Then 'user needs a customreport
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_totalSteps)
            UpdateActionLabel()
            UpdateDescriptionLabel2()
            LoadReportTree(index, False, "Report")
            tvwReports.HideSelection = False
        Else 'no report category is selected
            lblAction.Text = Nothing
            lblDescription.Text = "Note: The reports have been categorized based on the steps that the wizard follows for certain reports. Reports for which the steps are similar have been grouped together."
            lblInfo.Text = _selectCategoryHint
            cmdNext.Enabled = False
            ' Redraw of the tree is frozen while it is cleared and refilled, so it doesn't
            ' flicker. Windows lets only one window be locked at a time.
            DatabaseHelper.LockWindowUpdate(tvwReports.Handle.ToInt32)
            tvwReports.Nodes.Clear()
            tvwReports.Nodes.Add("No report category selected")
            ' Passing 0 releases the lock. Without this call the tree stays frozen.
            DatabaseHelper.LockWindowUpdate(0)
        End If
        ' Back is always disabled after a category change.
        cmdBack.Enabled = False
        ' This runs after every branch, so any Next state it sets replaces the Disabled value set
        ' for no category.
        Me.UpdateNextButtonState()
    End Sub
    Private Sub OnExportCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkExport.CheckStateChanged
        Dim blnExport As Boolean
        'Since the mousemove event for labels always fires
        'Hide the tooltip forcefully if its visible.
        'This scenario is when user mouseover a label with a tip and immediatly clicks the checkbox
        If ToolTip1.Active Then
            ' The tooltip is hidden first, so a tip shown just before the click does not stay on
            ' screen.
            ToolTip1.Hide(txttoaddress)
        End If

        ' An Indeterminate state counts as not exporting.
        blnExport = ChkExport.CheckState = System.Windows.Forms.CheckState.Checked

        'If user wants to export then we need to enable the export options
        lblExportPath.Enabled = blnExport
        lblExportType.Enabled = blnExport
        CmdBrowse.Enabled = blnExport
        txtExportPath.Enabled = blnExport
        'This is quite confusing.In the designer the backcolor selected for the textbox is gray
        'Programatically setting to grey wont work. Disabling the textbox will disable all styles, we have to change the backcolor,forecolor to accomplish it

        txtExportPath.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(blnExport, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
        OptExportType0.Enabled = blnExport
        OptExportType1.Enabled = blnExport
        OptExportType2.Enabled = blnExport
        OptExportType3.Enabled = blnExport
        OptExportType4.Enabled = blnExport
        OptExportType5.Enabled = blnExport
    End Sub
    '  PURPOSE:  Enables or disables the printer combo box
    Private Sub OnPrintCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkPrint.CheckStateChanged
        ' Edit mode swallows exactly one check change and clears itself, so the printer controls
        ' keep their current enabled state and colour for that one event.
        If _isEditMode Then
            _isEditMode = False
            Exit Sub
        End If
        Dim mblnState As Boolean

        'Since the mousemove event for labels always fires
        'Hide the tooltip forcefully if its visible.
        'This scenario is when user mouseover a label with a tip and immediatly clicks the checkbox
        If ToolTip1.Active Then
            ToolTip1.Hide(txttoaddress)
        End If

        ' An Indeterminate state counts as not printing.
        mblnState = ChkPrint.CheckState = System.Windows.Forms.CheckState.Checked

        lblPrinter.Enabled = mblnState
        cboPrinters.Enabled = mblnState
        'This is quite confusing.In the designer the backcolor selected for the textbox is gray
        'Programatically setting to grey wont work. Disabling the textbox will disable all styles, we have to change the backcolor,forecolor to accomplish it

        cboPrinters.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(mblnState, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))


    End Sub
    Private Sub OnSelectAllFoldersChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' The checkbox state is copied to every folder item, so unchecking it clears all of them.
        DatabaseHelper.ModifyListItemCheckState(lvwFolders, CBool(chkSelectAllFolders.CheckState = System.Windows.Forms.CheckState.Checked))
    End Sub

    Private Sub OnBrowseExportPath(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowse.Click
        ' Errors from the folder dialog are ignored. An empty result, such as a cancelled dialog,
        ' leaves the current path unchanged.
        On Error Resume Next
        Dim strPath As String
        strPath = CStr(NTFSAuditorCommon.mGlob.ActivateDlg(Me.Handle.ToInt32))
        If strPath <> "" Then
            txtExportPath.Text = strPath
        Else
            Exit Sub
        End If
    End Sub

    Private Sub SetAllFoldersChecked()
        DatabaseHelper.ModifyListItemCheckState(lvwFolders, True)
    End Sub

    Private Sub OnAddAccountClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowAccounts.Click
        ' At least one of user, global group or local group must be checked before accounts are
        ' loaded.
        If chkUser.CheckState = System.Windows.Forms.CheckState.Unchecked And chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked And chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        Else
            ' A report node must be selected in the tree, because its Name is passed as the key.
            Me.LoadAccountsFromHosts(lvwAccountsList, tvwReports.SelectedNode.Name, BackEndDbName("Enumerator"))
        End If

        ' The first account is preselected, so an add right after loading has an item to act on.
        If lvwAccountsList.Items.Count > 0 Then
            lvwAccountsList.Items(0).Selected = True
        End If
    End Sub

    Private Overloads Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' This starts from the incoming Cancel value, so a cancel already set elsewhere is kept
        ' unless this handler sets it too.
        Dim blnCancel As Boolean = e.Cancel
        Dim reason As CloseReason = e.CloseReason

        ' Any error from here on is skipped, and e.Cancel is still written at the end.
        On Error Resume Next
        Dim bln As Boolean
        bln = False
        Dim msg As String
        Dim mres As MsgBoxResult = MsgBoxResult.Yes

        ' No prompt while a finish is pending, so closing after Finish is never blocked.
        If _finishPending = False Then
            msg = "Are you sure you want to close the Power Export Wizard?"
            ' Steps 2 through _totalSteps always prompt. Step 1 prompts unless the task is new and
            ' no report has been added. Any other step value closes without asking.
            If _currentStep >= 2 And _currentStep <= _totalSteps Then
                bln = True
            ElseIf _currentStep = 1 Then
                bln = True
                'If Wizard is opened from first page and then cancelled, there is no need to prompt when there are no selections in PE tree
                If gTaskSettings.Mode = "Create" Then
                    If tvwDomainReports.Nodes.Count = 0 Then
                        bln = False
                    End If
                End If
            End If
            If bln = True Then
                ' DefaultButton2 makes No the default, so pressing Enter keeps the wizard open.
                mres = MsgBox(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Auditor")
                If mres = MsgBoxResult.Yes Then
                    ' Confirming discards the changes, so the task is no longer marked dirty.
                    gTaskSettings.IsDirty = False
                Else
                    blnCancel = True
                End If
            End If
        End If
        e.Cancel = blnCancel

    End Sub

    Private Sub OnHideIdenticalClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHideIdenticalPerm.Click

        If chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked Then
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Unchecked
        Else
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
        End If
    End Sub
    Private Sub OnAccountsListColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick
        'This function sets the sort order of listview columns in lvwAccountsList
        'Get a reference to object clicked
        Dim ch As ColumnHeader
        ch = lvwAccountsList.Columns(e.Column)
        ' Direction is kept per list, not per column, so clicking a different column reverses the
        ' current direction. When Sorting is None, neither branch runs and the order stays as it
        ' is.
        If lvwAccountsList.Sorting = SortOrder.Ascending Then
            lvwAccountsList.Sorting = SortOrder.Descending
            ' Assigning a new comparer re-sorts the items at once on the clicked column.
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Descending)
        ElseIf lvwAccountsList.Sorting = SortOrder.Descending Then
            lvwAccountsList.Sorting = SortOrder.Ascending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        End If
    End Sub
    Private Sub OnAddAccountToListClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwAccountsList.DoubleClick
        ' A double click reuses the add handler with the add button as sender, so both paths add
        ' the same selection.
        AddSelectedAccounts(cmdAddAccntToList, New System.EventArgs)
    End Sub
    Private Sub OnFoldersColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick
        'This function sets the sort order of listview columns in lvwFolders
        'Get a reference to object clicked
        Dim ch As ColumnHeader
        ch = lvwFolders.Columns(e.Column)
        ' Same toggle as the accounts list: direction is per list, and None leaves the order
        ' unchanged.
        If lvwFolders.Sorting = SortOrder.Ascending Then
            lvwFolders.Sorting = SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Descending)
        ElseIf lvwFolders.Sorting = SortOrder.Descending Then
            lvwFolders.Sorting = SortOrder.Ascending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        End If
    End Sub

    Private Sub OnSelectedAccountsColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick
        'This function sets the sort order of listview columns in lvwSelectedAccounts
        'Get a reference to object clicked
        Dim ch As ColumnHeader
        ch = lvwSelectedAccounts.Columns(e.Column)
        ' Same toggle as the accounts list: direction is per list, and None leaves the order
        ' unchanged.
        If lvwSelectedAccounts.Sorting = SortOrder.Ascending Then
            lvwSelectedAccounts.Sorting = SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Descending)
        ElseIf lvwSelectedAccounts.Sorting = SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(e.Column, SortOrder.Ascending)
        End If
    End Sub

End Class
End Namespace
