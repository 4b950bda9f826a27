' Manages the folder list behind report scheduling and runs reports from it. It fills a list view
' of UNC folder paths, either one at a time or in bulk from a text file shown behind a progress
' dialog. Each row is paired with a SharedFolderInfo entry in _folderItems, keyed by the
' lowercased path, which holds the subfolder options; the rows are keyed the same way. Checked
' rows are either written to tblSharedFoldersList for a report ID or passed to the permissions
' collector, whose per-folder queries then fill the shared grid. A tree of domains and hosts is
' also checked against the evaluation domain list.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the stored folder list for strRepID: earlier rows for that ID are deleted first,
    ''' then one row is appended per checked list item that has a matching entry in objFolderList.
    ''' Errors are swallowed by Resume Next, so a failed open or a failed row leaves the method
    ''' quietly with whatever was already written.
    ''' </summary>
    Private Sub SaveCheckedFoldersToTable(ByRef lvwList As System.Windows.Forms.ListView, ByRef strRepID As String, ByRef objFolderList As Collection, ByRef strReportDBName As String)
        On Error Resume Next

        Dim iCtr As Short

        Dim strServerName As String
        Dim objFolderInfo As SharedFolderInfo
        Dim objReportSharedFoldersRS As Object
        Dim objRptConn As Object


        ' The delete runs before the connection opens, so saving with nothing checked leaves the
        ' report with no folder rows at all.
        Call DatabaseHelper.Zap("tblSharedFoldersList", strReportDBName, "[ReportID] = " & DatabaseHelper.Quotes(strRepID))

        objRptConn = CreateObject("ADODB.Connection")

        If DatabaseHelper.OpenConnection(objRptConn, strReportDBName) Then
            objReportSharedFoldersRS = CreateObject("ADODB.Recordset")

            ' The "where 1=2" filter opens an empty recordset that is used only to append rows
            ' with AddNew/Update.
            If DatabaseHelper.OpenRecordSet(objReportSharedFoldersRS, "Select * from [tblSharedFoldersList] where 1=2", objRptConn, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic) Then
                For iCtr = 0 To lvwList.Items.Count - 1
                    Err.Clear()
                    If lvwList.Items(iCtr).Checked = True Then
                        ' Clearing here keeps an error left over from an earlier item from being
                        ' read as a failed lookup below.
                        Err.Clear()
                        ' Looking up a key that is not in the collection raises an error instead
                        ' of returning Nothing. Resume Next lets the Err.Number test below skip
                        ' such items.
                        objFolderInfo = objFolderList(lvwList.Items(iCtr).Text)
                        If Err.Number = 0 Then
                            objReportSharedFoldersRS.AddNew()
                            ' Takes the text between the leading "\\" and the next backslash. For
                            ' "\\srv01\share", InStr(3, ..., "\") returns 8, so Mid(text, 3, 5)
                            ' gives "srv01".
                            strServerName = Mid(lvwList.Items(iCtr).Text, 3, InStr(3, lvwList.Items(iCtr).Text, "\") - 3)
                            objReportSharedFoldersRS("ServerName") = strServerName
                            objReportSharedFoldersRS("Folder Path") = lvwList.Items(iCtr).Text
                            objReportSharedFoldersRS("Include subFolders") = objFolderInfo.IncludeSubFolders
                            objReportSharedFoldersRS("Folder Level") = objFolderInfo.SubFolderLevel
                            objReportSharedFoldersRS("ReportID") = strRepID
                            objReportSharedFoldersRS.Update()
                        End If
                    End If
                Next
                Call DatabaseHelper.CloseRecordset(objReportSharedFoldersRS, True)
            End If
            Call DatabaseHelper.CloseConnection(objRptConn)
        End If
    End Sub

    ''' <summary>
    ''' Runs permission collection for every checked folder and then loads one query per folder into
    ''' the shared grid. It also stores the last query and database name in ReportViewerSQLQuery and
    ''' ReportDBName. Any error is logged, and the cursor and window-update state are reset at
    ''' ExitProc.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef strRepID As String, ByRef lvwFolderList As System.Windows.Forms.ListView)
        On Error GoTo ErrHandler

        Dim blnIsRootFolder As Boolean

        Dim intCount As Integer
        Dim iCtr As Short
        Dim objCommonTask As Object

        Dim strCollectorDBName As String
        Dim strSQLQuery As String

        Dim arrSelectedNodePaths() As Object

        Me.Refresh()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        intCount = 0
        For iCtr = 0 To lvwFolderList.Items.Count - 1
            If lvwFolderList.Items(iCtr).Checked = True Then
                intCount = intCount + 1
                ' ReDim to intCount keeps one more slot than there are paths, so the last slot is
                ' always empty. With two checked folders the array runs 0..2, and slot 2 holds
                ' Nothing.
                ReDim Preserve arrSelectedNodePaths(intCount)
                arrSelectedNodePaths(intCount - 1) = lvwFolderList.Items(iCtr).Text
            End If
        Next

        If (intCount > 0) Then
            txtStatus.Visible = True
            txtCurrentlyProcessedFolderName.Visible = True
            objCommonTask = New NTFSAuditorManager.Reports
            With objCommonTask
                .GObj_DataHandler = StartupHelpers.GObj_DataHandler
                StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name
                ' Passing the raw handles of the two text boxes lets the collector write progress
                ' text straight into them while Collect runs.
                .PermissionsReportStatusWindowHandle = txtStatus.Handle.ToInt32
                .PermissionsReportFolderNameWindowHandle = txtCurrentlyProcessedFolderName.Handle.ToInt32

                ' Collect runs on the UI thread. The TextChanged handlers below call DoEvents so
                ' that status updates still paint during it.
                .Collect(strRepID, Me.Handle.ToInt32, _collectSubFolders, , , , arrSelectedNodePaths)

                txtCurrentlyProcessedFolderName.Visible = False
                txtStatus.Text = "Loading data..."

                strCollectorDBName = StartupHelpers.GObj_DataHandler.DbName("Reports")
                ' UBound covers the trailing empty slot made by ReDim. The empty-string test below
                ' skips it, because CStr of Nothing gives "".
                For intCount = 0 To UBound(arrSelectedNodePaths) Step 1
                    ' Only the first path is flagged as the root folder for FillDGrid. Every later
                    ' path is passed as False.
                    blnIsRootFolder = (intCount = 0)
                    If Not DatabaseHelper.ISEmpty(Trim(CStr(arrSelectedNodePaths(intCount)))) Then
                        .PutUNCFolderPathName(CStr(arrSelectedNodePaths(intCount)))
                        strSQLQuery = .Query
                        DatabaseHelper.FillDGrid(StartupHelpers.GObj_DataHandler.GGrid, strSQLQuery, strCollectorDBName, .GetGridHeader, False, blnIsRootFolder)
                        ' These are overwritten on each pass, so after the loop they hold the
                        ' query and database of the last non-empty path.
                        ReportViewerSQLQuery = strSQLQuery
                        ReportDBName = strCollectorDBName
                    End If
                Next

                txtStatus.Visible = False
                txtCurrentlyProcessedFolderName.Visible = False

            End With
            objCommonTask = Nothing
        End If
ExitProc:
        ' If no row was checked, the array was never dimensioned and stays Nothing. Erase is then
        ' skipped.
        If Not IsNothing(arrSelectedNodePaths) Then
            Erase arrSelectedNodePaths
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' Passing 0 to LockWindowUpdate releases any window lock. This runs on both the normal and
        ' the error path.
        Call DatabaseHelper.LockWindowUpdate(0)
        Exit Sub


ErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "PrepareFolderPermissionsReport")
        Resume ExitProc
    End Sub

    ''' <summary>
    ''' Writes the subfolder flag into column 1 and the level text into column 2 of an existing row.
    ''' It also sets the same values on the SharedFolderInfo found in _folderItems under the
    ''' lowercased key. A level of 0 shows "All". A positive level shows the number. When the flag
    ''' is False, the row shows "Not Applicable" and SubFolderLevel is left as it was.
    ''' </summary>
    Private Sub UpdateFolderListItem(ByRef objNode As System.Windows.Forms.ListViewItem, ByRef strKeyString As String, ByRef blnEnumerateSubFolders As Boolean, ByRef intLevel As Short, ByRef objList As Collection)

        Dim objFolderInfo As SharedFolderInfo
        If Not objNode Is Nothing Then
            objFolderInfo = _folderItems(VB.LCase$(strKeyString))
            ' SubItems(0) is the item's own text, so a count above 1 means column 1 already exists
            ' and can be overwritten instead of inserted.
            If objNode.SubItems.Count > 1 Then
                objNode.SubItems(1).Text = blnEnumerateSubFolders
            Else
                objNode.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, blnEnumerateSubFolders))
            End If
            If blnEnumerateSubFolders = True Then     'If folders are enumerated
                ' A negative level with the flag True matches neither branch: column 2 and
                ' SubFolderLevel stay unchanged, while IncludeSubFolders is still set.
                If intLevel > 0 Then       'if a specific level is specified
                    If objNode.SubItems.Count > 2 Then     'update the enumeration level for the corresponding node
                        objNode.SubItems(2).Text = CStr(intLevel)
                    Else
                        objNode.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(intLevel)))
                    End If
                    objFolderInfo.SubFolderLevel = intLevel
                ElseIf intLevel = 0 Then      ' if the intLevel option is set to enumerate all subfolders (level=0)
                    If objNode.SubItems.Count > 2 Then
                        objNode.SubItems(2).Text = "All"
                    Else
                        objNode.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                    objFolderInfo.SubFolderLevel = 0
                End If
            ElseIf blnEnumerateSubFolders = False Then          'if folders are not enumerated
                If objNode.SubItems.Count > 2 Then           'set the enumeration level to not applicable
                    objNode.SubItems(2).Text = "Not Applicable"
                Else
                    objNode.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                End If
            End If
            objFolderInfo.IncludeSubFolders = blnEnumerateSubFolders
        End If
    End Sub

    ''' <summary>
    ''' Adds a row and a SharedFolderInfo entry for a path not yet listed, both keyed by the
    ''' lowercased path. Adding a path that differs from an existing one only in case therefore does
    ''' nothing. Errors are swallowed by Resume Next.
    ''' </summary>
    Private Sub AddFolderToList(ByRef lvwList As System.Windows.Forms.ListView, ByRef strKeyString As String, ByRef objList As Collection)
        On Error Resume Next

        Dim blnIncludeSubFolders As Boolean
        Dim intLevel As Short
        Dim objListItem As System.Windows.Forms.ListViewItem

        If Not lvwList Is Nothing Then
            Err.Clear()
            ' The string indexer of ListView.Items returns Nothing for an unknown key, which is
            ' the signal that the path is new.
            objListItem = lvwList.Items.Item(VB.LCase$(strKeyString))
            If objListItem Is Nothing Then      'If a row for the input folder path is not present in the list view

                ' The key is lowercased but the shown text keeps the original case, so lookups
                ' elsewhere must lowercase their key as well.
                objListItem = lvwList.Items.Add(VB.LCase$(strKeyString), strKeyString, "") 'add a row for it.
                Err.Clear()

                Dim objFolderInfo As New SharedFolderInfo
                objFolderInfo.SharedFolderName = strKeyString
                ' The displayed columns come from the defaults of a new SharedFolderInfo, read
                ' here before the reference is released.
                blnIncludeSubFolders = objFolderInfo.IncludeSubFolders
                intLevel = objFolderInfo.SubFolderLevel
                objList.Add(objFolderInfo, VB.LCase$(strKeyString))
                objFolderInfo = Nothing

                ' A freshly added row has only SubItems(0). Both this test and the one for column
                ' 2 below therefore take their Insert branch, adding the flag and then the level.
                If objListItem.SubItems.Count > 1 Then
                    objListItem.SubItems(0).Text = blnIncludeSubFolders
                Else
                    objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                End If

                ' A default level of 0 means all subfolders and is shown as "All", matching
                ' UpdateFolderListItem.
                If intLevel = 0 Then
                    If objListItem.SubItems.Count > 2 Then
                        objListItem.SubItems(1).Text = "All"
                    Else
                        objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If objListItem.SubItems.Count > 2 Then
                        objListItem.SubItems(1).Text = intLevel
                    Else
                        objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, intLevel))
                    End If
                End If
            End If
        End If
    End Sub


    Public Sub txtStatus_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        ' DoEvents lets the box repaint and the form respond while long work holds the UI thread,
        ' which is when the collector updates this text.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Public Sub txtStatus_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub
    Public Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Public Sub txtCurrentlyProcessedFolderName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub


    ' Purpose : bulk specify list of UNC paths from text file


    Private Sub OnImportFileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo ErrHandler

        ' Clearing FileName first keeps the dialog from starting with the previously picked file.
        My.Forms.MainForm.dlgSharedFolderUNCPath.FileName = ""
        If My.Forms.MainForm.dlgSharedFolderUNCPath.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' _currentServer holds the chosen file path. When the dialog is cancelled it keeps its
            ' earlier value and nothing is imported.
            _currentServer = My.Forms.MainForm.dlgSharedFolderUNCPath.FileName
        Else
            Exit Sub
        End If

        If Not DatabaseHelper.ISEmpty(_currentServer) Then
            ' The import itself runs in Prepare. Prepare reads both mobjProcessingDialog and
            ' _currentServer, as set here.
            mobjProcessingDialog = New ProgressReporter()
            mobjProcessingDialog.DialogCaption = "Importing..."

            ' The form hands itself to the reporter, which can then reach the public Prepare and
            ' ImportUNCFolderPathListFromFile members.
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = My.Forms.frmProgressDialog
            mobjProcessingDialog.ShowDialog()
        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")
    End Sub

    ''' <summary>
    ''' Hides the cancel button, imports the file named in _currentServer, closes the dialog and
    ''' refreshes the folder buttons. It then reports the outcome. bStatus stays False when no
    ''' dialog exists or when no line passed validation.
    ''' </summary>
    Public Sub Prepare()
        Dim bStatus As Boolean
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _currentServer & """. Please wait...")
            bStatus = ImportUNCFolderPathListFromFile(_currentServer)
        End If
        mobjProcessingDialog.CloseDialog()
        Call UpdateFolderButtons()

        If bStatus Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
        End If
    End Sub

    ''' <summary>
    ''' Reads the file one Input field at a time, trims each value and drops a single trailing
    ''' backslash. It then adds and checks every value that is a valid UNC path. For example,
    ''' "\\srv\share\" becomes "\\srv\share". Returns True if at least one path was added and no
    ''' error occurred.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo ErrHandler

        Const DELIM_BACKSLASH As String = "\"

        Dim bFolderImported As Boolean

        Dim strFolderPathText As String

        Dim hFile As Short

        If Not DatabaseHelper.ISEmpty(strFilePathName) Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' FreeFile hands out a file number of 1 or more, so the test against Nothing (0) at
            ' ExitProc closes the file only if a number was taken.
            hFile = FreeFile

            FileOpen(hFile, strFilePathName, OpenMode.Input)
            Do While Not EOF(hFile)
                ' Input reads comma- or line-delimited fields, so a line containing a comma is
                ' split into separate path candidates.
                Input(hFile, strFolderPathText)
                strFolderPathText = Trim(strFolderPathText)
                If VB.Right(strFolderPathText, 1) = DELIM_BACKSLASH Then
                    strFolderPathText = Mid(strFolderPathText, 1, Len(strFolderPathText) - 1)
                End If
                Dim tmpvar As String = Trim(strFolderPathText)
                If DatabaseHelper.IsValidUNCPath(tmpvar) Then
                    If Not mobjProcessingDialog Is Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strFolderPathText)
                    End If
                    AddFolderToList(lvwFolders, strFolderPathText, _folderItems)
                    ' The row is checked through the lowercased key that AddFolderToList used.
                    ' This also covers a path that was already in the list.
                    lvwFolders.Items(VB.LCase$(Trim(strFolderPathText))).Checked = True
                    bFolderImported = True
                End If
            Loop
        End If
ExitProc:
        If Not hFile = Nothing Then
            FileClose(hFile)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ImportUNCFolderPathListFromFile = bFolderImported
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "ImportUNCFolderPathListFromFile")
        ' An error makes the result False even if some paths were added before it. Those rows stay
        ' in the list.
        bFolderImported = False
        Resume ExitProc
    End Function

    ''' <summary>
    ''' For every painted cell of Grd1, merging is applied to column 0. Column 1 is added only when
    ''' gblnSortColumn2 is set.
    ''' </summary>
    Private Sub OnCellPaintMergeRows(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        Call DatabaseHelper.MergeSelectedRow(sender, 0, e)
        If StartupHelpers.gblnSortColumn2 Then
            Call DatabaseHelper.MergeSelectedRow(sender, 1, e)
        End If
    End Sub

    ''' <summary>
    ''' Walks domain-level nodes and their direct children. A node counts as selected by its
    ''' checkbox, or by an image key of "checked" when the tree has no checkboxes. Each selected
    ''' node's domain (its parent's text for a child, its own text for a domain node) must appear in
    ''' the evaluation domain list. Returns False for a missing or empty tree, a missing start node,
    ''' a rejected domain or any error.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        On Error GoTo ErrHandler
        Dim blnIsEnumerationValid As Boolean
        Dim blnNodeChecked As Boolean
        Dim blnDomainValid As Boolean
        Dim NodeChild As System.Windows.Forms.TreeNode
        Dim objChildParentNode As System.Windows.Forms.TreeNode
        Dim strParentDomain As String

        blnDomainValid = True


        blnNodeChecked = False
        If Not objTreeview Is Nothing Then
            If objTreeview.Nodes.Count > 0 Then

                ' With a root node, the domains are the children of the second top-level node.
                ' Without one, they are the top-level nodes starting at the first.
                If blnHasRootNode Then
                    objChildParentNode = objTreeview.Nodes(1).FirstNode
                Else
                    objChildParentNode = objTreeview.Nodes(0)
                End If
                If Not objChildParentNode Is Nothing Then
                    Do While Not objChildParentNode Is Nothing
                        NodeChild = objChildParentNode.FirstNode

                        Do While Not NodeChild Is Nothing

                            blnNodeChecked = False
                            If objTreeview.CheckBoxes Then
                                blnNodeChecked = NodeChild.Checked
                            Else
                                blnNodeChecked = IIf(NodeChild.ImageKey = "checked", True, False)
                            End If
                            If blnNodeChecked Then
                                If Not NodeChild.Parent Is Nothing Then
                                    strParentDomain = NodeChild.Parent.Text
                                    If Not DatabaseHelper.LookupEvaluationDomainList(strParentDomain, ReportConstants.gvarAppEvaluationDomainList) Then
                                        blnDomainValid = False
                                        ' This leaves only the inner loop. The outer walk goes on,
                                        ' but blnDomainValid is never set back to True, so the
                                        ' result is still False.
                                        Exit Do
                                    End If
                                End If
                            End If

                            NodeChild = NodeChild.NextNode
                        Loop

                        blnNodeChecked = False
                        If objTreeview.CheckBoxes Then
                            blnNodeChecked = objChildParentNode.Checked
                        Else
                            blnNodeChecked = IIf(objChildParentNode.ImageKey = "checked", True, False)
                        End If
                        If blnNodeChecked Then
                            strParentDomain = objChildParentNode.Text
                            If Not DatabaseHelper.LookupEvaluationDomainList(strParentDomain, ReportConstants.gvarAppEvaluationDomainList) Then
                                blnDomainValid = False
                                Exit Do
                            End If
                        End If
                        objChildParentNode = objChildParentNode.NextNode
                    Loop

                    If Not blnDomainValid Then
                        blnIsEnumerationValid = False
                    Else
                        blnIsEnumerationValid = True
                    End If
                End If
            End If
        End If
        ' On an error, control jumps past this assignment, so the function returns its default
        ' False.
        EnumerateAndValidateHostSelection = blnIsEnumerationValid
ExitProc:
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-BuiltinReportWizard", "EnumerateAndValidateHostSelection")
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Searches the top-level server nodes, starting from the first, for an exact text match with
    ''' strhostName and acts on the first match only. When blnExpandNode is False the node is
    ''' expanded. When it is True the node is checked and handled as if clicked.
    ''' </summary>
    Private Sub SelectServerFolder(ByRef strhostName As String, Optional ByRef blnExpandNode As Boolean = False)
        Dim bLoopScanned As Boolean
        Dim NodeChild As System.Windows.Forms.TreeNode

        NodeChild = tvwSharedFolderListServers.Nodes(0)
        bLoopScanned = True

        Do While bLoopScanned And Not NodeChild Is Nothing
            If NodeChild.Text = strhostName Then
                If blnExpandNode = False Then
                    NodeChild.Expand()
                Else
                    ' Setting False then True leaves the node checked whatever its earlier state.
                    NodeChild.Checked = False
                    NodeChild.Checked = True
                    ' Calls the click handler directly with MouseButtons.None, so the same
                    ' handling runs as for a user click on this node.
                    OnSharedFolderNodeMouseClick(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(NodeChild, Windows.Forms.MouseButtons.None, 0, 0, 0))
                End If
                bLoopScanned = False
            End If
            NodeChild = NodeChild.NextNode
        Loop
    End Sub

End Class
End Namespace
