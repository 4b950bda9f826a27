' Builds the scheduling summary grid, stores the shared-folder selection for a report, imports UNC
' folder paths from a text file, and opens the host, account or folder selection form from the
' summary. Each database step branches on the back end: MDB goes through ADODB objects and the
' mGlob helpers, and SQL goes through DatabaseHelper with a table-name prefix. An import starts in
' the button handler, which stores the chosen file path in _criteriaText and shows a
' ProcessingDialog with this form as its data collector. Prepare then reads that dialog and path,
' runs ImportUNCFolderPathListFromFile, and reports the result. In the summary grid, the
' mouse-move handler sets the hand cursor, and the click handler only acts while that cursor is
' showing.
#Region "Imports"

Imports System.IO

#End Region

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits Form

#Region "Controls"
#End Region

#Region "Private variables"

    'Folders collection

    'selected report type

    'determines whether the selected report is network/non network report

    'name of top level node (domain/network)

    'path of the file to import

    'Used to determine whether a non network report is selected

#End Region

#Region "Progress dialog control"
#End Region

#Region "Private functions"

    ''' <summary>
    ''' Returns the report's hosts as one parenthesized, comma-joined string, or an empty string
    ''' when the connection or recordset fails to open or no rows match. For example, hosts
    ''' "DOM\srv1" and "srv2" give "(" &amp; Quotes("\\srv1") &amp; "," &amp; Quotes("\\srv2") &amp;
    ''' ")".
    ''' </summary>
    Private Function BuildHostListForReport(ByRef strReportName As String) As String
        'code done to get server name of all queried items
        Dim mCn As Object
        Dim mRs As Object
        Dim mstrUNCPath As String
        Dim mblnRSOpened As Boolean
        Dim mblnCNOpened As Boolean
        Dim strQuery As String
        Dim mstrQueryOutput As String = String.Empty

        mCn = Nothing
        mRs = Nothing
        mblnCNOpened = False
        mblnRSOpened = False
        strQuery = String.Empty

        ' BackEndDatabase MDB uses the ADODB path and SQL uses the SQL path. Any other value
        ' opens nothing and yields an empty string.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mCn = CreateObject("ADODB.Connection")
            ' For MDB, opens the database that DbName resolves for "TempScheduleInfo"; strQuery
            ' stays empty on this path.
            mblnCNOpened = (NTFSAuditorCommon.mGlob.OpenConnection(mCn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")))
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            'Since a function is already available for sql, we can take advantage of that and avoid redundant code.
            mblnCNOpened = DatabaseHelper.OpenDBConnectionEx(mCn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' For SQL, strQuery holds the table-name prefix that is prepended to the table name
            ' inside the brackets below.
            strQuery = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If mblnCNOpened = True Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mRs = CreateObject("ADODB.Recordset")
                'code done to get hosts queried for that report
                mblnRSOpened = NTFSAuditorCommon.mGlob.OpenRecordSet(mRs, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName), mCn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' The SQL table name is the prefix followed by tblHostsListForObjectEnum, so the
                ' query targets the resource-specific copy of the table.
                mblnRSOpened = NTFSAuditorCommon.mGlob.OpenRecordsetEx(mCn, mRs, "Select * from [" & strQuery & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName))

            End If
            If mblnRSOpened Then
                Do While Not mRs.EOF
                    mstrUNCPath = mRs("Host Name").Value
                    ' InStr returns 0 when there is no backslash, which counts as False and leaves
                    ' the name unchanged. Otherwise everything up to and including the first
                    ' backslash is dropped, so "DOM\srv1" becomes "srv1" and "A\B\C" becomes
                    ' "B\C".
                    If InStr(mstrUNCPath, "\") Then
                        mstrUNCPath = Mid(mstrUNCPath, InStr(mstrUNCPath, "\") + 1)
                    End If
                    ' Every row adds a trailing comma, and the check after the loop trims the last
                    ' one.
                    mstrQueryOutput = mstrQueryOutput & NTFSAuditorCommon.mGlob.Quotes("\\" & mstrUNCPath) & ","
                    mRs.MoveNext()
                Loop
                ' The recordset is closed by the helper that matches the back end that opened it,
                ' and only when it opened.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(mRs, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(mRs)

                End If

            End If

            ' The connection is closed only inside the opened branch, again using the matching
            ' back-end helper.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(mCn)
            Else
                DatabaseHelper.CloseDBConnectionEx(mCn)
            End If

        End If

        ' A nonzero Len counts as True. The last comma is dropped and the list is wrapped in
        ' parentheses, while an empty result is returned unchanged.
        If Len(mstrQueryOutput) Then mstrQueryOutput = "(" & Microsoft.VisualBasic.Left(mstrQueryOutput, Len(mstrQueryOutput) - 1) & ")"

        BuildHostListForReport = mstrQueryOutput

    End Function

    ''' <summary>
    ''' Rebuilds the grid's columns from zero on every call. User/group mode has seven columns, with
    ''' accounts at index 1, which shifts every later column one place right. Shared-folder mode has
    ''' six columns. If neither mode is set, the grid is left with no columns.
    ''' </summary>
    Private Sub ConfigureSummaryColumns()
        With Me.grdSummary
            .ColumnCount = 0
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            'based on the type of report display corresponding objects
            If IsUserGroupMode Then
                .ColumnCount = 7
                .Columns.Item(0).HeaderText = "Report Name"
                .Columns.Item(1).HeaderText = "User/Group" & vbCrLf & "Accounts"
                .Columns.Item(2).HeaderText = "Shared Folders"
                .Columns.Item(3).HeaderText = "Export As"
                .Columns.Item(4).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
                .Columns.Item(5).HeaderText = "Printer"
                .Columns.Item(6).HeaderText = "E-mail"
            ElseIf IsSharedFolderMode Then
                .ColumnCount = 6
                .Columns.Item(0).HeaderText = "Report Name"
                .Columns.Item(1).HeaderText = "Shared Folders"
                .Columns.Item(2).HeaderText = "Export As"
                .Columns.Item(3).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
                .Columns.Item(4).HeaderText = "Printer"
                .Columns.Item(5).HeaderText = "E-mail"
            End If
        End With
    End Sub
    ''' <summary>
    ''' Appends one summary row for a report node. mColIndex is 1 in user/group mode and 0
    ''' otherwise, so Export As, Export Folder and Printer fall at columns 3, 4 and 5 in user/group
    ''' mode and at 2, 3 and 4 in shared-folder mode.
    ''' </summary>
    Private Sub AddSummaryRow(ByRef mDataGrid As DataGridView, ByRef mTreeNode As TreeNode)
        Dim mColIndex As Short
        Dim mintLeft As Single
        Dim mExportFolder As String

        ConfigureSummaryColumns()
        ' Joins export path and task name with exactly one backslash. For task "Weekly", both
        ' "C:\Out" and "C:\Out\" give "C:\Out\Weekly".
        If Microsoft.VisualBasic.Right(_deliveryOptions.ExportPath, 1) <> "\" Then
            mExportFolder = _deliveryOptions.ExportPath & "\" & Trim(Me.TxtTaskName.Text)
        Else
            mExportFolder = _deliveryOptions.ExportPath & Trim(Me.TxtTaskName.Text)
        End If

        mColIndex = 0
        mintLeft = 0

        mDataGrid.RowCount = mDataGrid.RowCount + 1
        With lblCaption
            .Height = 15
            .Width = mDataGrid.Columns.Item(0).Width
            .Text = mTreeNode.Text
        End With
        mDataGrid.Rows(mDataGrid.RowCount - 1).Cells(0).Value = mTreeNode.Text

        'set the action as viewing the report data and set the tag as report ID
        mDataGrid.Rows(mDataGrid.RowCount - 1).Cells(1).Value = "Click here to view"
        mDataGrid.Rows(mDataGrid.RowCount - 1).Cells(1).Style.ForeColor = Color.Blue
        mDataGrid.Rows(mDataGrid.RowCount - 1).Cells(1).Style.Font = New Font(DefaultFont, FontStyle.Underline)

        If IsUserGroupMode Then
            mDataGrid.Rows(mDataGrid.RowCount - 1).Cells(2).Value = "Click here to view"
            mDataGrid.Rows(mDataGrid.RowCount - 1).Cells(2).Style.ForeColor = Color.Blue
            mDataGrid.Rows(mDataGrid.RowCount - 1).Cells(2).Style.Font = New Font(DefaultFont, FontStyle.Underline)
            ' Offset applied to every later column index in this method.
            mColIndex = 1
        ElseIf IsSharedFolderMode Then
            mColIndex = 0
        End If

        ' The export format and folder cells are filled only when export is enabled; otherwise
        ' they stay blank.
        If _deliveryOptions.ExportReport Then
            lblCaption.Height = 15
            lblCaption.Width = mDataGrid.Columns.Item(3 + mColIndex).Width
            lblCaption.Text = mExportFolder

            mDataGrid.Rows.Item(mDataGrid.RowCount - 1).Cells(2 + mColIndex).Value = _deliveryOptions.ExportFormat
            mDataGrid.Rows.Item(mDataGrid.RowCount - 1).Cells(3 + mColIndex).Value = mExportFolder

        End If

        ' The printer cell is filled only when printing is enabled.
        If _deliveryOptions.PrintReport Then
            lblCaption.Height = 15
            lblCaption.Width = mDataGrid.Columns.Item(4 + mColIndex).Width
            lblCaption.Text = _deliveryOptions.PrinterName

            mDataGrid.Rows.Item(mDataGrid.RowCount - 1).Cells(4 + mColIndex).Value = _deliveryOptions.PrinterName

        End If

        'Email port
        If _deliveryOptions.EmailReport Then
            lblCaption.Height = 15
            ' The e-mail cell index is chosen directly rather than through mColIndex: 6 in
            ' user/group mode and 5 otherwise, which is the last column of each layout.
            lblCaption.Width = mDataGrid.Columns.Item(4).Width
            If IsUserGroupMode Then
                mDataGrid.Rows.Item(mDataGrid.RowCount - 1).Cells(6).Value = _deliveryOptions.SentAddress
            Else
                mDataGrid.Rows.Item(mDataGrid.RowCount - 1).Cells(5).Value = _deliveryOptions.SentAddress
            End If

        End If

        ' The row Tag holds the node name with every "Report" removed, so "Report42" becomes "42".
        ' OnSummaryCellClick puts "Report" back in front when the report is not standard.
        mDataGrid.Rows(mDataGrid.RowCount - 1).Tag = Replace(mTreeNode.Name, "Report", "")

    End Sub

    ''' <summary>
    ''' Replaces the stored folder rows for one report: rows with this ReportID are deleted first,
    ''' then one row is inserted per list item. On Error Resume Next lets any failing statement be
    ''' skipped while the loop carries on.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef mobjListView As ListView, ByRef mstrReportID As String, ByRef mstrTaskName As String, ByRef mFoldersCollection As Collection, ByRef mDbPathName As String, ByVal strSearchTableResName As String)
        On Error Resume Next

        Dim mintFolderIndex As Short
        Dim mblnIncludeSubFolders As Boolean
        Dim mintSubFolderLevel As Short
        Dim mCn As Object
        Dim mRs As Object = Nothing
        Dim mobjSharedFolderInfo As NTFSAuditorCommon.SharedFolderInfo
        Dim mblnRSOpened As Boolean
        Dim mstrAccessPath As String = String.Empty
        Dim mstrServerName As String = String.Empty
        Dim mstrDomainName As String
        Dim mblnCNOpened As Boolean
        mCn = Nothing

        mstrDomainName = String.Empty
        mblnCNOpened = False
        mblnRSOpened = False


        ' A missing or empty list returns before the delete, so the report's existing rows are
        ' left in place.
        If mobjListView Is Nothing Then Exit Sub
        If mobjListView.Items.Count = 0 Then Exit Sub
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            mCn = CreateObject("ADODB.Connection")
            'code done to delete required entries from the table
            NTFSAuditorCommon.mGlob.Zap("tblSharedFoldersList", mDbPathName, "[ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(mstrReportID))
            mblnCNOpened = NTFSAuditorCommon.mGlob.OpenConnection(mCn, mDbPathName)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            DatabaseHelper.ZapSQLTable("[" & strSearchTableResName & "tblSharedFoldersList]", mDbPathName, "[ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(mstrReportID))
            mblnCNOpened = DatabaseHelper.OpenDBConnectionEx(mCn, mDbPathName)

        End If

        If mblnCNOpened = True Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mRs = CreateObject("ADODB.Recordset")
                ' The always-false "where 1=2" filter opens an empty recordset that still carries
                ' the table's columns, which is all AddNew needs.
                mblnRSOpened = NTFSAuditorCommon.mGlob.OpenRecordSet(mRs, "Select * from [tblSharedFoldersList] where 1=2", mCn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                mblnRSOpened = NTFSAuditorCommon.mGlob.OpenRecordsetEx(mCn, mRs, "Select * from [" & strSearchTableResName & "tblSharedFoldersList] where 1=2")

            End If
            If mblnRSOpened Then
                For mintFolderIndex = 0 To mobjListView.Items.Count - 1
                    mstrAccessPath = mobjListView.Items.Item(mintFolderIndex).Text
                    ' The server name is the text between the leading "\\" and the next backslash.
                    ' For "\\srv1\share", InStr(3, ...) is 7 and 7 - 3 = 4, giving "srv1".
                    mstrServerName = Mid(mstrAccessPath, 3, InStr(3, mstrAccessPath, "\") - 3)
                    ' The domain name comes from the list item's Tag.
                    mstrDomainName = mobjListView.Items.Item(mintFolderIndex).Tag
                    ' The folders collection is keyed by the lowercased path, the same key form
                    ' the import uses to find list items.
                    mobjSharedFolderInfo = mFoldersCollection.Item(LCase(mstrAccessPath))
                    mblnIncludeSubFolders = mobjSharedFolderInfo.IncludeSubFolders
                    mintSubFolderLevel = mobjSharedFolderInfo.SubFolderLevel
                    mRs.AddNew()
                    mRs("TaskName").Value = mstrTaskName
                    mRs("ReportID").Value = mstrReportID
                    mRs("ServerName").Value = mstrServerName
                    mRs("Folder Path").Value = mstrAccessPath
                    mRs("Folder Level").Value = mintSubFolderLevel
                    mRs("Include subFolders").Value = mblnIncludeSubFolders
                    mRs("DomainName").Value = mstrDomainName
                    mRs.Update()
                Next
                ' The recordset is closed with the helper that matches the back end, and the
                ' connection is closed in the same way just after.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(mRs, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(mRs)

                End If

            End If
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(mCn)
            Else
                DatabaseHelper.CloseDBConnectionEx(mCn)
            End If

        End If
    End Sub

#End Region

#Region "GUI Events"
    ''' <summary>
    ''' Double-clicking the folder list runs the edit-settings button handler, but only when the
    ''' list has items.
    ''' </summary>
    Private Sub OnEditFolderSettingsClick2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwFolders.DoubleClick
        If lvwFolders.Items.Count > 0 Then
            OnEditFolderSettingsClick(cmdEditFolderSettings, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds tvwDomainReports from the tvwReports tree. With blnAllItems, the walk starts at the
    ''' first child of "Domains" and adds the children of that node and of each following sibling.
    ''' Without it, the walk starts only when ReportNameFilter is "Domains": it adds the children of
    ''' the Domains node and stops at the first sibling with a different name. For any other filter,
    ''' the node is Nothing and nothing is added.
    ''' </summary>
    Private Sub LoadDomainReports(ByRef blnAllItems As Boolean)
        Dim mobjParentNode As TreeNode = Nothing

        Me.tvwDomainReports.Nodes.Clear()

        If blnAllItems = True Then
            'set the parent node to the beginning
            mobjParentNode = Me.tvwReports.Nodes.Item("Domains").FirstNode
        ElseIf ReportNameFilter = "Domains" Then
            'code done to get parent node
            mobjParentNode = Me.tvwReports.Nodes.Item("Domains")
        End If

        If blnAllItems = True Then
            Do Until mobjParentNode Is Nothing
                AddCheckedNodesToTree(Me.tvwDomainReports, mobjParentNode.FirstNode, blnAllItems)
                mobjParentNode = mobjParentNode.NextNode
            Loop
        Else
            Do While Not mobjParentNode Is Nothing AndAlso mobjParentNode.Name = "Domains"
                AddCheckedNodesToTree(Me.tvwDomainReports, mobjParentNode.FirstNode, blnAllItems)
                'code done to move to next node
                mobjParentNode = mobjParentNode.NextNode
                If mobjParentNode Is Nothing Then Exit Do
            Loop
        End If
        ' Tooltips are enabled once the tree has been filled.
        DatabaseHelper.EnableTreeviewTooltips(Me.tvwDomainReports)
        'select first node
        If Me.tvwDomainReports.Nodes.Count > 0 Then
            Me.tvwDomainReports.SelectedNode = tvwDomainReports.Nodes.Item(0)
            ' Calls the click handler directly, with MouseButtons.None, so the views that depend
            ' on the first node load as if the user had clicked it.
            tvwDomainReports_NodeMouseClick(Me.tvwDomainReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(Me.tvwDomainReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a .txt file and keeps its path in _criteriaText. Cancelling exits before
    ''' any dialog is created. The processing dialog gets this form as its DataCollectorObject, and
    ''' Prepare reads the same dialog field and path.
    ''' </summary>
    Private Sub ImportFolderListFromFile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo errHandler

        MainForm.OpenFileDialog1.FileName = ""
        MainForm.OpenFileDialog1.Filter = "Text Documents (*.txt)|*.txt"
        If MainForm.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _criteriaText = MainForm.OpenFileDialog1.FileName
        Else
            Exit Sub
        End If
        If Not IsNothing(_criteriaText) Then
            mobjProcessingDialog = New NTFSAuditorDomainScanner.ProcessingDialog()
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = New NTFSAuditorDomainScanner.frmProgressDialog
            mobjProcessingDialog.ShowDialog()

        End If

        Exit Sub
errHandler:
        ' Errors are only logged under the form's old handler name; no message is shown to the
        ' user.
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")

    End Sub

    ''' <summary>
    ''' Hides the cancel button, runs the import with the stored path, closes the dialog and
    ''' refreshes the folder controls. When mobjProcessingDialog is Nothing, mblnResult stays False
    ''' and the failure message is shown.
    ''' </summary>
    Public Sub Prepare()
        Dim mblnResult As Boolean
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _criteriaText & """. Please wait...")
            mblnResult = ImportUNCFolderPathListFromFile(_criteriaText)
        End If
        mobjProcessingDialog.CloseDialog()
        UpdateFolderControlsEnabled()
        If mblnResult Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
        End If
    End Sub

    ''' <summary>
    ''' Reads the file one field at a time with Input, which splits on line ends and commas. Each
    ''' valid UNC path becomes a checked item in lvwFolders and an entry in _sharedFolders. Returns
    ''' True if at least one valid path was added.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim mblnImportSuccess As Boolean
        Dim mintFileHandleShares As Short
        On Error GoTo errHandler
        Dim mstrFolderPath As String
        mstrFolderPath = ""

        ' An empty path returns False before the cursor changes or a file is opened.
        If DatabaseHelper.ISEmpty(strFilePathName) Then Exit Function
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        mintFileHandleShares = CShort(FreeFile())
        FileOpen(mintFileHandleShares, strFilePathName, OpenMode.Input)

        Do While Not EOF(mintFileHandleShares) = True
            Input(mintFileHandleShares, mstrFolderPath)
            mstrFolderPath = Trim(mstrFolderPath)
            ' A single trailing backslash is removed, so "\\srv1\share\" and "\\srv1\share"
            ' produce the same entry.
            If Microsoft.VisualBasic.Right(mstrFolderPath, 1) = "\" Then
                mstrFolderPath = Mid(mstrFolderPath, 1, Len(mstrFolderPath) - 1)
            End If
            ' Invalid entries are skipped without any message. The progress dialog, when present,
            ' shows each accepted path.
            If DatabaseHelper.IsValidUNCPath(mstrFolderPath) Then
                'when processing dialog exists
                If Not mobjProcessingDialog Is Nothing Then
                    'code done to show the folder currently getting added from file
                    mobjProcessingDialog.SetReportItemDescription(mstrFolderPath)
                End If
                'code done to get server name
                Dim strComputerName As String = String.Empty
                Dim strNetBIOSName As String
                Dim mstrDomainName As String = String.Empty
                strNetBIOSName = String.Empty
                Dim objDomainObject As Object = Nothing

                ' The computer name is taken from the path and then looked up to find its domain
                ' and NetBIOS name.
                DatabaseHelper.GetComputerNameFromUncPath(mstrFolderPath, strComputerName)

                Dim mstrComputerName As String = strComputerName

                NTFSAuditorCommon.mGlob.GetComputerDomainName(mstrComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, mstrDomainName, strNetBIOSName, objDomainObject)
                ' The item is tagged with the domain only when both the domain and the NetBIOS
                ' name were found; otherwise it gets an empty tag.
                If Not (DatabaseHelper.ISEmpty(mstrDomainName)) And Not (DatabaseHelper.ISEmpty(strNetBIOSName)) Then

                    Dim strADsPath As String

                    strADsPath = String.Empty

                    strADsPath = "D" & mstrDomainName & "\" & strNetBIOSName

                    AddFolderListItem(Me.lvwFolders, mstrFolderPath, Me._sharedFolders, mstrDomainName)
                Else
                    AddFolderListItem(Me.lvwFolders, mstrFolderPath, Me._sharedFolders, "")
                End If
                ' The item is found by its lowercased path, which means AddFolderListItem must key
                ' items that way.
                Me.lvwFolders.Items.Item(LCase(mstrFolderPath)).Checked = True
                mblnImportSuccess = True
            End If
        Loop

' Reached both at the normal end and through Resume after an error, so the file is closed and the
' cursor restored either way.
exitHandler:
        If mintFileHandleShares <> 0 Then
            FileClose(mintFileHandleShares)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Return mblnImportSuccess

errHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "ImportUNCFolderPathListFromFile")
        ' An error makes the whole import return False, even though items already added stay in
        ' the list.
        mblnImportSuccess = False
        Resume exitHandler
    End Function

    ''' <summary>
    ''' Clears the seven day checkboxes, chkday0 through chkday6.
    ''' </summary>
    Private Sub ClearDayCheckBoxes()
        Me.chkday0.CheckState = CheckState.Unchecked
        Me.chkday1.CheckState = CheckState.Unchecked
        Me.chkday2.CheckState = CheckState.Unchecked
        Me.chkday3.CheckState = CheckState.Unchecked
        Me.chkday4.CheckState = CheckState.Unchecked
        Me.chkday5.CheckState = CheckState.Unchecked
        Me.chkday6.CheckState = CheckState.Unchecked

    End Sub

    ''' <summary>
    ''' Acts only while the hand cursor is showing, so clicks on cells the mouse-move handler left
    ''' at the default cursor are ignored. It sets ReportHostsForm's fields and then shows that form
    ''' modally.
    ''' </summary>
    Private Sub OnSummaryCellClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdSummary.CellContentClick
        Dim mReportID As String
        If grdSummary.Cursor = System.Windows.Forms.Cursors.Hand Then

            If _isStandardReport = False Then
                ' For non-standard reports, the ID is rebuilt from the row Tag, so "42" becomes
                ' "Report42". Standard reports instead map the displayed name to the internal tab
                ' name.
                mReportID = "Report" & grdSummary.CurrentRow.Tag
            Else
                mReportID = grdSummary.CurrentRow.Cells(0).Value
                'code done to modify the report id
                mReportID = DatabaseHelper.GetInternalTabNameFromDisplayTabName(mReportID)
            End If
            ReportHostsForm.gstrReportID = mReportID
            ReportHostsForm.gblnIsForSchdule = True
            ' The task type is standard or builtin, following _isStandardReport.
            ReportHostsForm.gTaskType = IIf(_isStandardReport, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin)
            ReportHostsForm.gstrReportTitle = grdSummary.CurrentRow.Cells(0).Value
            ReportHostsForm.gstrTaskName = Trim(Me.TxtTaskName.Text)
            'code done to tell the controller the action taken from the GUI
            If _clickActionsEnabled = False Then
                ReportHostsForm.gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection
            Else
                If IsUserGroupMode Then
                    'code done if its a network type of report
                    If eventArgs.ColumnIndex = 1 Then
                        ReportHostsForm.gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
                    ElseIf eventArgs.ColumnIndex = 2 Then
                        ReportHostsForm.gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                    End If
                ElseIf IsSharedFolderMode Then
                    'code done if its any other network report
                    ReportHostsForm.gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

                End If
            End If
            ReportHostsForm.ShowDialog()
            ReportHostsForm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shows the hand cursor over column 1 on data rows; RowIndex -1 is the header row. Column 2
    ''' shows the hand only when click actions are enabled and the grid is in user/group mode, which
    ''' matches what OnSummaryCellClick handles.
    ''' </summary>
    Private Sub OnSummaryCellMouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdSummary.CellMouseMove
        On Error Resume Next
        Dim mgDataGrid As System.Drawing.Graphics
        mgDataGrid = Me.grdSummary.CreateGraphics

        With grdSummary

            If eventArgs.ColumnIndex = 1 And eventArgs.RowIndex <> -1 Then
                .Cursor = System.Windows.Forms.Cursors.Hand
            ElseIf eventArgs.ColumnIndex = 2 And eventArgs.RowIndex <> -1 Then
                .Cursor = System.Windows.Forms.Cursors.Default
                If _clickActionsEnabled Then
                    If IsUserGroupMode Then
                        .Cursor = System.Windows.Forms.Cursors.Hand
                    End If
                End If
            Else
                .Cursor = System.Windows.Forms.Cursors.Default
            End If
        End With
        mgDataGrid.Dispose()
    End Sub
#End Region

End Class
End Namespace
