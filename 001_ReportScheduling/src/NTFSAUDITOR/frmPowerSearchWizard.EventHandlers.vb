' Event handlers and helpers for a multi-page search wizard that builds a list of folders in
' lvwFolders and steps between panels. Folder rows come from share records read from the database,
' from typed paths, or from a text file of UNC paths. Every path goes through AddFolderItem, which
' keys each list row and its SharedFolderInfo entry in a Collection by the lowercase path.
' Keyboard and tree-node handlers share the _isLoaded flag: a navigation key-down sets it, and the
' next node click consumes it instead of acting. File import needs ImportFolderPathsFromFile to
' set _currentDomain and mobjProcessingDialog before the public Prepare runs
' ImportUNCFolderPathListFromFile and reports the result.
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    Private _reportKey As String = "Report255"

    'this variable says what kind of Audit operation it is going to be
    Private _auditInfoSelection As New NTFSAuditorCommon.AuditInfoSelection
    Private _searchInfo As New NTFSAuditorCommon.SearchInfo

    Private _searchFilter As String = String.Empty

    Private WithEvents objStatusUpdater As New Pelvera.Office.Application.UI.ProcessStatusUpdater(True)

    Private _cancelRequested As Boolean = False
    Private _isFolderListChanged As Boolean = False
    Private _foldersLoaded As Boolean = False
    Private _basicPermissionList As New List(Of String)
    Private _advancedPermissionList As New List(Of String)
    Private _accountNames As New List(Of String)
    Private _accountIndexByRow As New Dictionary(Of Integer, String)
    Private _isPermissionsDirty As Boolean = False
    Private _isAuditDirty As Boolean = False
    Private _globalGroupFlag As Boolean = False
    Private _lastSearchTerm As String = String.Empty
    Private _accountDisplayMap As New Dictionary(Of String, String)
    Private _folderOwnerMap As New Dictionary(Of String, String)
    Private _folderLookup As New Dictionary(Of Integer, String)
    Private _dcOptionValue As Integer = 0

    ''' <summary>
    ''' Reads the tblShares rows for the chosen servers and adds each share path to lvwFolders, then
    ''' selects the first row. Under On Error Resume Next a failing open or read step is skipped and
    ''' the method carries on.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef lvwCtlName As ListView, ByRef strServerName As String, ByRef strComputer As String, ByRef p_sobjSharedFolders As Collection, ByVal strDBName As String)
        On Error Resume Next
        Dim objRst As Object
        Dim blnState As Boolean
        Dim blnOpen As Boolean
        Dim strServerNameEx As String
        Dim objConn As Object

        blnOpen = False
        blnState = False
        ' The result is appended right after "in", so it has to carry the whole parenthesised SQL
        ' list itself. An empty result skips the database completely.
        strServerNameEx = PrepareSelectedServersList(strServerName)

        If Not DatabaseHelper.ISEmpty(strServerNameEx) Then
            ' BackEndDatabase MDB uses an ADODB connection and recordset. SQL uses the Ex helpers
            ' and prefixes the table name with strDBName. Any other value opens nothing.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConn = CreateObject("ADODB.Connection")
                blnOpen = NTFSAuditorCommon.mGlob.OpenConnection(objConn, strComputer)
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpen = DatabaseHelper.OpenDBConnectionEx(objConn, strComputer)
            End If

            ' blnOpen stays False when the backend is neither MDB nor SQL, so in that case nothing
            ' is read and nothing is closed.
            If blnOpen Then

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRst = CreateObject("ADODB.Recordset")
                    blnState = NTFSAuditorCommon.mGlob.OpenRecordSet(objRst, "Select * from [tblShares] where [ServerName] in " & strServerNameEx, objConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' strDBName is placed directly in front of tblShares inside the brackets, with
                    ' no separator added.
                    blnState = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objConn, objRst, "Select * from [" & strDBName & "tblShares] where [ServerName] in " & strServerNameEx)
                End If

                If blnState Then
                    Do While Not objRst.EOF
                        ' The DomainName column becomes the row's image key, so the icon shown is
                        ' whichever image-list entry has that domain name as its key.
                        Call AddFolderItem(lvwFolders, objRst("Share Path").Value, p_sobjSharedFolders, objRst("DomainName").value)
                        objRst.MoveNext()
                    Loop
                    ' Each recordset and connection is closed with the helper that matches the
                    ' backend that opened it.
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(objRst, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(objRst)
                    End If
                End If

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(objConn)
                Else
                    DatabaseHelper.CloseDBConnectionEx(objConn)
                End If

            End If
        End If
        ' With no rows loaded this is skipped, so an empty list is left with no selection.
        If lvwFolders.Items.Count > 0 Then
            lvwFolders.Items(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Every folder-dependent control follows whether lvwFolders has any rows. cmdCancel, which
    ''' acts as the Next button, is also enabled when the helper reports a selected folder.
    ''' </summary>
    Private Sub UpdateButtonStates()
        cmdEditFolderSettings.Enabled = lvwFolders.Items.Count > 0
        chkSelectAllFolders.Enabled = lvwFolders.Items.Count > 0
        chkHideIdenticalPermissions.Enabled = lvwFolders.Items.Count > 0
        chkFiles.Enabled = lvwFolders.Items.Count > 0
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders)
        cmdRemove.Enabled = lvwFolders.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Adds one folder row unless a row with the same lowercase key already exists. For example,
    ''' "\\Srv\Data" followed by "\\srv\data" gives a single row. The row's display text keeps the
    ''' case of the first spelling.
    ''' </summary>
    Private Sub AddFolderItem(ByRef lvwCtlName As ListView, ByRef strFolderPath As String, ByRef colSharedFolders As Collection, ByVal strImageKey As String)
        On Error Resume Next

        Dim objListItem As ListViewItem
        Dim objSF As NTFSAuditorCommon.SharedFolderInfo
        Dim blnIncludeSubFolders As Boolean
        Dim shtSubfolderLevels As Short

        If Not lvwCtlName Is Nothing Then

            Err.Clear()
            ' The string indexer returns Nothing when no row has this key. Any error here is
            ' cleared by On Error Resume Next, which also leaves the item Nothing.
            objListItem = lvwCtlName.Items.Item(LCase(strFolderPath))

            If objListItem Is Nothing Then
                objListItem = lvwCtlName.Items.Add(LCase(strFolderPath), strFolderPath, strImageKey)
                Err.Clear()

                ' The new SharedFolderInfo only has its name set, so the subfolder columns show
                ' its default IncludeSubFolders and SubFolderLevel values.
                objSF = New NTFSAuditorCommon.SharedFolderInfo
                objSF.SharedFolderName = strFolderPath
                ' Created on first use, as the share pickers do (a new search starts with none).
                If colSharedFolders Is Nothing Then colSharedFolders = New Collection()

                blnIncludeSubFolders = objSF.IncludeSubFolders
                shtSubfolderLevels = objSF.SubFolderLevel

                ' The collection uses the same lowercase key as the list row, which keeps the two
                ' in step. If the key is already in the collection, Add raises an error that is
                ' ignored, and the older entry stays.
                colSharedFolders.Add(objSF, LCase(strFolderPath))
                objSF = Nothing

                ' A new item has one subitem (its own text), so on a fresh row the Insert branch
                ' runs. Column 1 then gets the Boolean as text, "True" or "False".
                If objListItem.SubItems.Count > 1 Then
                    objListItem.SubItems(0).Text = blnIncludeSubFolders
                Else
                    objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                End If

                ' A level of 0 is shown as "All", and EditFolderSettings reads "All" back as 0. A
                ' level of 3 is shown as "3".
                If shtSubfolderLevels = 0 Then

                    If objListItem.SubItems.Count > 2 Then
                        objListItem.SubItems(1).Text = "All"
                    Else
                        objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If

                Else

                    If objListItem.SubItems.Count > 2 Then
                        objListItem.SubItems(1).Text = shtSubfolderLevels
                    Else
                        objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, shtSubfolderLevels))
                    End If

                End If

            End If

        End If

    End Sub

    Private Sub OnSearchReset()
    End Sub

    ''' <summary>
    ''' Applies only when the node's first child uses the "torch" image; the node must have a child,
    ''' because FirstNode is read directly. DoEvents lets the status message paint before it is
    ''' cleared.
    ''' </summary>
    Private Sub OnDomainNodeSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs)
        Dim objTreeNode As System.Windows.Forms.TreeNode

        objTreeNode = eventArgs.Node

        If objTreeNode.FirstNode.ImageKey = "torch" Then

            MainForm.MessageLabel.Text = "Searching servers in '" & objTreeNode.Text & "' domain..."

            System.Windows.Forms.Application.DoEvents()

            MainForm.MessageLabel.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' End, Home and the arrow keys set _isLoaded, so the click that follows a keyboard move leaves
    ''' the node's checked image alone. Any other key clears the flag.
    ''' </summary>
    Private Sub OnKeyDownTrackNavigation(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Integer division by &H10000 moves the modifier bits down, giving Shift = 1, Ctrl = 2 and
        ' Alt = 4.
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)

        Select Case KeyCode
            Case System.Windows.Forms.Keys.End, System.Windows.Forms.Keys.Home, System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down
                _isLoaded = True
            Case Else
                _isLoaded = False
        End Select
    End Sub

    Private Sub OnKeyPressFilter(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        ' Keys.Enter (13) and Keys.Space (32) equal the ASCII codes of those characters. Both are
        ' swallowed by setting the character to 0 and marking the event handled.
        If KeyAscii = System.Windows.Forms.Keys.Enter Or KeyAscii = System.Windows.Forms.Keys.Space Then
            KeyAscii = 0
            _isLoaded = False
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Swaps a node's image between "checked" and "unchecked" on click. Nodes with any other image
    ''' are left alone, and one click is skipped after a navigation key.
    ''' </summary>
    Private Sub OnTreeNodeCheckToggle(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim objSelectedNode As System.Windows.Forms.TreeNode
        objSelectedNode = eventArgs.Node

        On Error Resume Next

        If _isLoaded Then
            _isLoaded = False
            Exit Sub
        ElseIf Not (objSelectedNode.ImageKey = "unchecked") And Not (objSelectedNode.ImageKey = "checked") Then
            Exit Sub
        End If

        ' SelectedImageKey is set to the same key so the selected node does not show a different
        ' image.
        objSelectedNode.ImageKey = IIf(objSelectedNode.ImageKey = "unchecked", "checked", "unchecked")
        objSelectedNode.SelectedImageKey = objSelectedNode.ImageKey

    End Sub

    ''' <summary>
    ''' Behaves the same as OnDomainNodeSelected and expects the node to have at least one child.
    ''' </summary>
    Private Sub OnDomainNodeAfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs)
        Dim objEventArgs As System.Windows.Forms.TreeViewEventArgs
        Dim objTreeNode As System.Windows.Forms.TreeNode

        objEventArgs = eventArgs
        objTreeNode = objEventArgs.Node

        If objTreeNode.FirstNode.ImageKey = "torch" Then

            MainForm.MessageLabel.Text = "Searching servers in '" & objTreeNode.Text & "' domain..."

            System.Windows.Forms.Application.DoEvents()

            MainForm.MessageLabel.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' Any key-down clears the flag, so the next node click is treated as a real click.
    ''' </summary>
    Private Sub OnKeyDownResetNavigation(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = CShort(eventArgs.KeyData \ &H10000)

        _isLoaded = False

    End Sub

    Private Sub OnKeyPressNavigationFilter(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        If KeyAscii = System.Windows.Forms.Keys.Enter Or KeyAscii = System.Windows.Forms.Keys.Space Then
            KeyAscii = 0
            _isLoaded = False
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Consumes the navigation flag if it is set; otherwise the click does nothing.
    ''' </summary>
    Private Sub OnTreeNodeClickNoAction(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim objSelectedNode As System.Windows.Forms.TreeNode
        objSelectedNode = eventArgs.Node

        On Error Resume Next

        If _isLoaded Then
            _isLoaded = False
            Exit Sub
        End If

        Err.Clear()
        Err.Clear()

    End Sub

    Private Sub OnFolderPathTextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFolderPath.TextChanged
        ' VB Trim strips spaces only, so a path made only of spaces leaves the Add button
        ' disabled.
        cmdAddFolder.Enabled = Not Len(Trim(txtFolderPath.Text)) = 0
    End Sub

    Private Sub OnFolderPathKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        ' Enter runs the same handler as clicking Add. KeyAscii is not changed here, so the key
        ' press is not marked handled.
        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            Call OnAddFolderClick(cmdAddFolder, New System.EventArgs())
        End If

        eventArgs.KeyChar = Chr(KeyAscii)

        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

    Private Sub OnPlaceholderEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Tag holds the current order. Ascending goes to Descending, Descending goes to Ascending, and
    ''' anything else, such as the initial empty Tag, goes to Descending. The order is not tracked
    ''' per column, so clicking a different column continues the same toggle.
    ''' </summary>
    Private Sub SortFolderColumn(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFolders.ColumnClick
        If lvwFolders.Tag = System.Windows.Forms.SortOrder.Ascending Then
            lvwFolders.Tag = System.Windows.Forms.SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending)
        ElseIf lvwFolders.Tag = System.Windows.Forms.SortOrder.Descending Then
            lvwFolders.Tag = System.Windows.Forms.SortOrder.Ascending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending)
        Else
            lvwFolders.Tag = System.Windows.Forms.SortOrder.Descending
            lvwFolders.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending)
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking an empty list does nothing. Otherwise EditFolderSettings still needs a
    ''' selected row.
    ''' </summary>
    Private Sub OnEditFolderSettingsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwFolders.DoubleClick
        If lvwFolders.Items.Count > 0 Then
            Call EditFolderSettings(cmdEditFolderSettings, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a SharedFolderInfo from the selected row's columns. Column 1 must parse with CBool.
    ''' Column 2 set to "All" or "Not Applicable" becomes level 0, and other text is converted with
    ''' CShort, so "3" becomes 3. The shared collection and the list view travel with it to the
    ''' modal options dialog.
    ''' </summary>
    Private Sub EditFolderSettings(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolderSettings.Click
        Dim objSelectedFolderInfo As NTFSAuditorCommon.SharedFolderInfo
        If lvwFolders.SelectedItems.Count > 0 Then
            objSelectedFolderInfo = New NTFSAuditorCommon.SharedFolderInfo

            objSelectedFolderInfo.SharedFolderName = lvwFolders.SelectedItems(0).Text
            objSelectedFolderInfo.IncludeSubFolders = CBool(lvwFolders.SelectedItems(0).SubItems(1).Text)

            If lvwFolders.SelectedItems(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems(0).SubItems(2).Text = "Not Applicable" Then
                objSelectedFolderInfo.SubFolderLevel = 0
            Else
                objSelectedFolderInfo.SubFolderLevel = CShort(lvwFolders.SelectedItems(0).SubItems(2).Text)
            End If

            objSelectedFolderInfo.SharedFoldersListCollection = _sharedFolders
            objSelectedFolderInfo.SourceSharedFoldersListview = lvwFolders

            FolderOptionsForm.gSharedFolderInfo = objSelectedFolderInfo
            FolderOptionsForm.ShowDialog()

            FolderOptionsForm = Nothing
            objSelectedFolderInfo = Nothing

        Else
            MessageBox.Show("Select a folder in the list", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub OnFolderItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwFolders.ItemChecked
        Dim objListItem As ListViewItem = e.Item

        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

    ''' <summary>
    ''' The order is toggled through the Sorting property. When Sorting is None, neither branch runs
    ''' and the click changes nothing.
    ''' </summary>
    Private Sub SortSelectedAccountsColumn(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwSelectedAccounts.ColumnClick
        Dim objListView As ColumnHeader

        objListView = lvwSelectedAccounts.Columns(eventArgs.Column)

        If lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending Then
            lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Descending)
        ElseIf lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Descending Then
            lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
            lvwSelectedAccounts.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending)
        End If

    End Sub

    ''' <summary>
    ''' The copy gets the source's key and text and no image. Column 1 receives the text of the
    ''' source's SubItems(0), which is the source item's own text.
    ''' </summary>
    Private Sub CopyListViewItem(ByRef lvwTarget As ListView, ByRef objSourceItem As ListViewItem)
        Dim objNewItem As ListViewItem

        objNewItem = lvwTarget.Items.Add(objSourceItem.Name, objSourceItem.Text, "")
        If objNewItem.SubItems.Count > 1 Then
            objNewItem.SubItems(0).Text = objSourceItem.SubItems(0).Text
        Else
            objNewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, objSourceItem.SubItems(0).Text))
        End If
    End Sub

    ''' <summary>
    ''' Cell 0 supplies both the key and the text, and cell 1 fills column 1. Both cells need a
    ''' non-null Value, because ToString is called on each.
    ''' </summary>
    Private Sub CopyGridRowToListView(ByRef lvwTarget As ListView, ByRef objRow As DataGridViewRow)
        Dim objNewItem As ListViewItem

        objNewItem = lvwTarget.Items.Add(objRow.Cells(0).Value.ToString, objRow.Cells(0).Value.ToString, "")
        If objNewItem.SubItems.Count > 1 Then
            objNewItem.SubItems(0).Text = objRow.Cells(1).Value.ToString
        Else
            objNewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, objRow.Cells(1).Value.ToString))
        End If
    End Sub

    Private Sub OnAccountsSelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim lngCount As Long = 0

        Call OnSearchReset()

        ' On the accounts page, Next is available only while at least one account is listed.
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count > 0

    End Sub

    ''' <summary>
    ''' Removes the first selected account, then selects the last remaining item so a selection
    ''' survives the removal.
    ''' </summary>
    Private Sub RemoveSelectedAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        If lvwSelectedAccounts.Items.Count > 0 Then
            If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                Call RemoveListViewItemAt(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)
                If lvwSelectedAccounts.Items.Count > 0 Then
                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
            End If
        End If

        Call OnSearchReset()

    End Sub

    ''' <summary>
    ''' Steps one page back. At page 1 the button disables itself, so the counter cannot go below 1
    ''' through this handler. Next is re-enabled and relabelled every time.
    ''' </summary>
    Private Sub GoToPreviousPage(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        If _currentPage = _maxStep Then
            _currentPage -= 1
        Else
            _currentPage -= 1
        End If

        If _currentPage = 1 Then
            cmdOK.Enabled = False
        End If

        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True

        If _currentPage = 1 Then
            pnlFolders.Visible = True
            pnlFolders.BringToFront()
        ElseIf _currentPage = 2 Then
            ' Page 2 depends on ACEOption. "DACL" shows the permissions panel and "SACL" shows the
            ' audit panel; any other value leaves page 2 without a panel brought forward.
            If Me.ACEOption = "DACL" Then
                InnerPanel.Visible = True
                InnerPanel.BringToFront()
                trvAdvancedPermissions.ExpandAll()
            ElseIf Me.ACEOption = "SACL" Then
                pnlSACL.Visible = True
                pnlSACL.BringToFront()
                trvAuditPermissions.ExpandAll()
            End If
        ElseIf _currentPage = 3 Then
            pnlAccountsSelection.Visible = True
            pnlAccountsSelection.BringToFront()
        ElseIf _currentPage = 4 Then
            SecondaryPanel.Visible = True
            SecondaryPanel.BringToFront()
        End If

        Call UpdateStepBanner()

    End Sub

    ''' <summary>
    ''' Asks for a .txt file and opens the processing dialog with this form as its data collector.
    ''' The actual import happens in Prepare, which reads _currentDomain and mobjProcessingDialog.
    ''' </summary>
    Private Sub ImportFolderPathsFromFile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo CmdImportFolderUNCPathFromFileError

        MainForm.OpenFileDialog1.FileName = ""
        MainForm.OpenFileDialog1.Filter = "Text Documents (*.txt)|*.txt"
        If MainForm.OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then     'Checking whether the user cancelled the operation
            ' _currentDomain holds the import file path. On cancel it keeps any earlier value and
            ' nothing is imported.
            _currentDomain = MainForm.OpenFileDialog1.FileName 'Copy file name if not cancel
        Else
            Exit Sub
        End If

        If Not DatabaseHelper.ISEmpty(_currentDomain) Then
            mobjProcessingDialog = New NTFSAuditorDomainScanner.ProcessingDialog
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = New NTFSAuditorDomainScanner.frmProgressDialog
            mobjProcessingDialog.ShowDialog()

        End If

        Exit Sub

' Errors are only written to the log under this form and handler name; the user is not shown a
' message.
CmdImportFolderUNCPathFromFileError:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdImportFolderUNCPathFromFile_Click")

    End Sub

    Private Sub RemoveListViewItemAt(ByRef lvwTarget As ListView, ByRef intIndex As Integer)
        lvwTarget.Items.RemoveAt(intIndex)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        _isInitialized = True
    End Sub

    ''' <summary>
    ''' ACEOption set here decides which panel GoToPreviousPage shows for page 2.
    ''' </summary>
    Public Sub New(ByVal ACEType As String)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.ACEOption = ACEType
        _isInitialized = True
    End Sub

    ''' <summary>
    ''' Checks or unchecks every folder row to match the check box, then refreshes Next, because the
    ''' check state changed.
    ''' </summary>
    Private Sub ToggleSelectAllFolders(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        'Modify State of List items
        Call DatabaseHelper.ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = System.Windows.Forms.CheckState.Checked)
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

    ''' <summary>
    ''' Needs mobjProcessingDialog to be set, because CloseDialog is called on it even outside the
    ''' If. The success message appears when at least one valid path was imported.
    ''' </summary>
    Public Sub Prepare()
        Dim blnResult As Boolean

        If mobjProcessingDialog IsNot Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _currentDomain & """. Please wait...")

            blnResult = ImportUNCFolderPathListFromFile(_currentDomain)
        End If
        mobjProcessingDialog.CloseDialog()
        Call UpdateButtonStates()
        If blnResult Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one line of the file is a valid UNC path. Each valid path is
    ''' added through AddFolderItem and its row is checked. An error logs, returns False and stops
    ''' the loop, but rows already added stay in the list.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo g_test_Err

        Dim strReadFromFile As String = ""
        Dim iFile As Short
        Dim blnResult As Boolean
        Dim strServerName As String
        Dim strComputerDomai As String
        Dim strDomainName As String
        Dim strMail As String
        Dim objGroup As Object

        If Not DatabaseHelper.ISEmpty(strFilePathName) Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            iFile = FreeFile()

            FileOpen(iFile, strFilePathName, OpenMode.Input)
            Do While Not EOF(iFile)
                ' VB Input reads delimited fields, so a comma inside a line splits it into
                ' separate entries.
                Input(iFile, strReadFromFile)
                strReadFromFile = Trim(strReadFromFile)

                ' One trailing backslash is removed, so "\\srv\share\" is imported as
                ' "\\srv\share".
                If Strings.Right(strReadFromFile, 1) = "\" Then
                    strReadFromFile = Mid(strReadFromFile, 1, Len(strReadFromFile) - 1)
                End If

                If DatabaseHelper.IsValidUNCPath(Trim(strReadFromFile)) Then
                    If Not (mobjProcessingDialog Is Nothing) Then
                        mobjProcessingDialog.SetReportItemDescription(strReadFromFile)
                    End If

                    strServerName = String.Empty
                    strDomainName = String.Empty
                    strComputerDomai = String.Empty
                    objGroup = Nothing

                    'Get Computer Domain Name from UNC Path
                    Call DatabaseHelper.GetComputerNameFromUncPath(strReadFromFile, strServerName)
                    Call NTFSAuditorCommon.mGlob.GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainName, strComputerDomai, objGroup)

                    ' The domain name becomes the image key only when both the domain and the
                    ' computer's domain were resolved. Otherwise the row gets no image.
                    If (Not DatabaseHelper.ISEmpty(strDomainName)) And (Not DatabaseHelper.ISEmpty(strComputerDomai)) Then
                        strMail = String.Empty
                        strMail = "D" & strDomainName & "\" & strComputerDomai
                        Call AddFolderItem(lvwFolders, strReadFromFile, _sharedFolders, strDomainName)
                    Else
                        Call AddFolderItem(lvwFolders, strReadFromFile, _sharedFolders, "")
                    End If

                    ' The row is found by the same lowercase trimmed key AddFolderItem uses, so a
                    ' path that was already listed is checked as well.
                    lvwFolders.Items(LCase(Trim(strReadFromFile))).Checked = True
                    blnResult = True

                End If

            Loop
        End If

g_test_exit:

        ' FreeFile returns a number of 1 or more. An error before FreeFile leaves iFile at 0, so
        ' no file is closed in that case.
        If iFile <> Nothing Then
            FileClose(iFile)
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ImportUNCFolderPathListFromFile = blnResult

        Exit Function

' After logging, Resume jumps to the exit label, which closes the file and restores the cursor.
g_test_Err:

        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
                                "NTFSAUDITOR-Main-frmPowerSearchWizard", "ImportUNCFolderPathListFromFile")

        blnResult = False
        Resume g_test_exit

    End Function

End Class
End Namespace
