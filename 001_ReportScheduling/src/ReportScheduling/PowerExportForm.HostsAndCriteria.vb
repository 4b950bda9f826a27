' Fills the report tree and the host grids of the power export form from the schedule database,
' and handles clicks on its criteria and domain trees. Each loader picks a path from
' ADConnectionManager.BackEndDatabase: either ADO helpers against an MDB file or the SQL helpers
' with a table prefix, both opening the TempScheduleInfo store. It then reads tblScheduledReports
' or tblSchedules and writes the rows into a tree view or a one-column grid, closing the recordset
' before the connection. SetGridColumns must reset a grid before rows are appended to it. The
' mouse-down handlers on both trees set the shared _isDirty flag, and the domain tree's
' double-click reads it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon


Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Re-checks every report listed in tblScheduledReports in tvwReports and replays a node click
    ''' for each one, so each restored report gets the same per-node handling as a user click. Under
    ''' On Error Resume Next any failing step is skipped and the loop carries on.
    ''' </summary>
    Private Sub LoadScheduledReports(Optional ByRef CriteriaDesc As String = "unchecked")
        On Error Resume Next
        Dim DBConn, RS As Object
        Dim RowsInserted, IsConnected As Boolean
        Dim reportNode As TreeNode
        Dim TablePrefix As String = String.Empty

        DBConn = Nothing
        RS = Nothing
        IsConnected = False
        RowsInserted = False
        ' Only the SQL path needs TablePrefix; the MDB path queries the bare table name. Any other
        ' backend value opens nothing.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            DBConn = CreateObject("ADODB.Connection")
            IsConnected = NTFSAuditorCommon.mGlob.OpenConnection(DBConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            IsConnected = DatabaseHelper.OpenDBConnectionEx(DBConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            TablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If


        ' A BackEndDatabase value other than MDB or SQL leaves IsConnected False, so nothing is
        ' loaded or closed.
        If IsConnected Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                RS = CreateObject("ADODB.Recordset")
                RowsInserted = NTFSAuditorCommon.mGlob.OpenRecordSet(RS, "Select * from tblScheduledReports", DBConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                RowsInserted = mGlob.OpenRecordsetEx(DBConn, RS, "Select * from [" & TablePrefix & "tblScheduledReports]")
            End If

            ' RowsInserted holds whether the recordset opened, not whether it returned rows; an
            ' empty result just skips the loop and still closes the recordset.
            If RowsInserted Then
                Do While Not RS.EOF
                    ' Clearing reportNode first matters: when Find returns an empty array,
                    ' indexing it raises, Resume Next moves on, and reportNode stays Nothing, so
                    ' the If below skips a report name with no matching node.
                    reportNode = Nothing
                    ' Nodes.Find matches on node Name (the key), not on Text, and with True it
                    ' searches every depth; only the first match is used.
                    reportNode = tvwReports.Nodes.Find(RS("Report Name").Value, True)(0)
                    If Not reportNode Is Nothing Then
                        reportNode.Checked = True
                        tvwReports_NodeMouseClick(tvwReports, New TreeNodeMouseClickEventArgs(reportNode, MouseButtons.None, 0, 0, 0))
                    End If
                    RS.MoveNext()
                Loop
                ' The recordset and connection must be closed with the helpers of the backend that
                ' opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(RS, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(RS)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(DBConn)
            Else
                DatabaseHelper.CloseDBConnectionEx(DBConn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same search as HasCheckedItems, except that IsRootNode_Builtin decides which nodes cannot
    ''' count as checked items.
    ''' </summary>
    Private Function HasCheckedItemsBuiltin(ByRef tvwWork As TreeView) As Boolean
        Dim IsCheckedVal As Boolean

        IsCheckedVal = False

        Dim TANode As TreeNode
        For Each TANode In tvwWork.Nodes
            If Not IsRootNode_Builtin(TANode.Text) Then
                If TANode.Checked Then
                    IsCheckedVal = True
                    Exit For
                End If
            End If
            '--- Hierarchial Scanning is enabled - Parent-child-sub child
            FindCheckedNodeBuiltin(TANode, IsCheckedVal)
            If IsCheckedVal Then Exit For
        Next

        HasCheckedItemsBuiltin = IsCheckedVal

    End Function

    ''' <summary>
    ''' Returns True as soon as any node whose text IsRootNode rejects is checked, at any depth.
    ''' Top-level nodes are tested directly; deeper ones through FindCheckedNode. An empty tree
    ''' returns False.
    ''' </summary>
    Private Function HasCheckedItems(ByRef tvwWork As TreeView) As Boolean
        Dim IsCheckedVal As Boolean

        IsCheckedVal = False

        Dim TANode As TreeNode
        For Each TANode In tvwWork.Nodes
            If Not IsRootNode(TANode.Text) Then
                If TANode.Checked Then
                    IsCheckedVal = True
                    Exit For
                End If
            End If
            '--- Hierarchial Scanning is enabled - Parent-child-sub child
            FindCheckedNode(TANode, IsCheckedVal)
            If IsCheckedVal Then Exit For
        Next

        HasCheckedItems = IsCheckedVal


    End Function

    ''' <summary>
    ''' Depth-first recursion that sets the ByRef flag and unwinds on the first hit; it never resets
    ''' the flag to False.
    ''' </summary>
    Private Sub FindCheckedNode(ByVal TANode As TreeNode, ByRef IsCheckedVal As Boolean)
        Dim TANodeChild As TreeNode

        ' A checked node that IsRootNode accepts does not count, but its children are still
        ' searched.
        If Not IsRootNode(TANode.Text) AndAlso TANode.Checked Then
            IsCheckedVal = True
        Else
            For Each TANodeChild In TANode.Nodes
                FindCheckedNode(TANodeChild, IsCheckedVal)
                If IsCheckedVal Then
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Recursive twin of FindCheckedNode that uses IsRootNode_Builtin for the root test.
    ''' </summary>
    Private Sub FindCheckedNodeBuiltin(ByVal TANode As TreeNode, ByRef IsCheckedVal As Boolean)
        Dim TANodeChild As TreeNode

        If Not IsRootNode_Builtin(TANode.Text) AndAlso TANode.Checked Then
            IsCheckedVal = True
        Else
            For Each TANodeChild In TANode.Nodes
                FindCheckedNodeBuiltin(TANodeChild, IsCheckedVal)
                If IsCheckedVal Then
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' nLevel limits depth: 1 or more scans the node's direct children, 2 or more also scans
    ''' grandchildren and walks on to the node's following siblings. Example: with nLevel 1, a
    ''' checked grandchild is missed and so are later siblings.
    ''' </summary>
    Private Function IsNodeOrChildChecked(ByVal TANode2 As TreeNode, Optional ByVal nLevel As Short = 3) As Boolean
        '--- Desc: Checks whether the node or any of its contained nodes is checked
        '--- Input: TANode2: Node object
        '--- Output: Boolean value representing whether any checked  nodes are there
        '   or not
        Dim TANodeParent As TreeNode
        Dim TANodeChild As TreeNode

        Dim IsCheckedVal As Boolean
        TANodeParent = TANode2

        ' A checked starting node wins at once. Following siblings reached by the walk below only
        ' have their own Checked read when they have no children.
        If TANodeParent.Checked = True Then
            IsNodeOrChildChecked = True
            Exit Function
        End If


        IsCheckedVal = False
        '--- Find out the checked nodes - TreeView control
        While (Not TANodeParent Is Nothing) And (Not IsCheckedVal)
            ' For a child with children (and nLevel of 2 or more), only its grandchildren are
            ' read; when the child has none, its own Checked decides.
            If TANodeParent.GetNodeCount(False) > 0 And nLevel >= 1 Then
                '--- If it has Child Nodes then 
                TANodeChild = TANodeParent.FirstNode
                While (Not TANodeChild Is Nothing) And (Not IsCheckedVal)
                    '--- Loop through all the child nodes
                    IsCheckedVal = TANodeChild.Checked

                    If IsCheckedVal = False Then
                        If TANodeChild.GetNodeCount(False) > 0 And nLevel >= 2 Then
                            Dim TANodeSubChild As TreeNode
                            TANodeSubChild = TANodeChild.FirstNode

                            While (Not TANodeSubChild Is Nothing) And (Not IsCheckedVal)
                                '--- Loop through all the sub child nodes

                                IsCheckedVal = TANodeSubChild.Checked

                                '--- Pick the next sibling
                                TANodeSubChild = TANodeSubChild.NextNode
                            End While
                        Else
                            IsCheckedVal = TANodeChild.Checked
                        End If
                    End If

                    '--- Pick the next sibling
                    TANodeChild = TANodeChild.NextNode

                End While
            Else
                ' A node with no children, or nLevel 0, is judged by its own Checked value. For
                ' the starting node this is already False after the early exit.
                IsCheckedVal = TANodeParent.Checked
            End If
            ' Example: nLevel 3 with siblings A, B, C starting at A: A's subtree is checked, then
            ' B's, then C's, until one hits or NextNode returns Nothing.
            If nLevel >= 2 Then
                '--- Pick the next parent
                TANodeParent = TANodeParent.NextNode
            Else
                Exit While
            End If
        End While
        '--- Return whether any items 
        IsNodeOrChildChecked = IsCheckedVal

    End Function

    ''' <summary>
    ''' The grid is late bound (Option Strict Off), so any object exposing DataGridView-style
    ''' ColumnCount and Columns works here.
    ''' </summary>
    Private Sub SetGridColumns(ByRef grid As Object, ByRef isDomainGrid As Boolean, Optional ByRef HeaderText As String = "")
        With grid
            ' Dropping to zero columns first discards the previous column, so each load starts
            ' from one fresh column with the new header.
            .ColumnCount = 0
            .ColumnCount = 1
            ' An explicit header wins; otherwise isDomainGrid True gives the domain header and False the
            ' server header.
            If DatabaseHelper.ISEmpty(HeaderText) Then
                If isDomainGrid Then
                    .Columns(0).HeaderText = "Domain Name"
                Else
                    .Columns(0).HeaderText = "Server Name"
                End If
            Else
                .Columns(0).HeaderText = HeaderText
            End If

        End With
    End Sub

    ''' <summary>
    ''' Lists the domains scheduled for a tab in grdHosts, one row per tblSchedules record,
    ''' optionally tagged with their scan option. An empty result shows a single placeholder row.
    ''' </summary>
    Private Sub LoadDomainsIntoGrid(ByRef grdHosts As DataGridView, ByRef TabName As String, ByRef ShowScanOption As Boolean)
        Dim IsEmptyList As Boolean
        Dim IsConnected As Boolean
        Dim ScanOption As Short
        Dim DBConn As Object = Nothing
        Dim RS As Object = Nothing
        IsConnected = False
        Dim IsOpened As Boolean = False
        Cursor.Current = Cursors.WaitCursor
        Dim HostName, SQLQuery, InternalTabName, TablePrefix As String
        ' Redraw of the grid is locked while rows are added; the LockWindowUpdate(0) call at the
        ' end releases it.
        DatabaseHelper.LockWindowUpdate(grdHosts.Handle.ToInt32())
        SetGridColumns(grdHosts, True)
        ' The caller passes a display tab name; the STab column is matched against the internal
        ' name this lookup returns.
        InternalTabName = DatabaseHelper.GetInternalTabNameFromDisplayTabName(TabName)
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            DBConn = CreateObject("ADODB.Connection")
            ' Quotes wraps the tab name for inclusion in the SQL text; the same filter is built
            ' for both backends.
            SQLQuery = "Select * from tblSchedules where [STab] = " & NTFSAuditorCommon.mGlob.Quotes(InternalTabName)
            IsConnected = NTFSAuditorCommon.mGlob.OpenConnection(DBConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            If IsConnected Then
                RS = CreateObject("ADODB.Recordset")
                IsOpened = NTFSAuditorCommon.mGlob.OpenRecordSet(RS, SQLQuery, DBConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            TablePrefix = String.Empty
            TablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            IsConnected = DatabaseHelper.OpenDBConnectionEx(DBConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' On SQL the table name is the resource prefix joined to tblSchedules inside brackets,
            ' matching the name used in LoadScheduledReports.
            SQLQuery = "Select * from [" & TablePrefix & "tblSchedules] where [STab] = " & NTFSAuditorCommon.mGlob.Quotes(InternalTabName)
            If IsConnected Then
                IsOpened = mGlob.OpenRecordsetEx(DBConn, RS, SQLQuery)
            End If
        End If
        If IsConnected Then
            If IsOpened Then
                ' IsEmptyList is only set when the recordset opened. A failed connection or query
                ' leaves it False, so no placeholder is shown and the grid keeps just its header.
                IsEmptyList = RS.EOF
                Do While Not RS.EOF
                    If ShowScanOption Then
                        HostName = RS("Src Name").Value
                        ' Example: Src Name "CORP" with a scan option of 0 becomes "CORP "
                        ' followed by FullScanLabel; any other value uses RestrictedScanLabel.
                        ScanOption = DatabaseHelper.GetDomainScanOption(HostName, InternalTabName, "", True)
                        ' Rows stored under the "Domains-Trust" tab keep their bare name with no
                        ' scan label.
                        If RS("STab").Value <> "Domains-Trust" Then
                            HostName = HostName & " " & IIf(ScanOption = 0, FullScanLabel, RestrictedScanLabel)
                        End If
                        ' RowCount grows by one per record and the new last row takes the value,
                        ' so rows appear in recordset order.
                        grdHosts.RowCount = grdHosts.RowCount + 1
                        grdHosts.Rows(grdHosts.RowCount - 1).Cells(0).Value = HostName
                    Else
                        grdHosts.RowCount = grdHosts.RowCount + 1
                        grdHosts.Rows(grdHosts.RowCount - 1).Cells(0).Value = RS("Src Name").Value
                    End If
                    RS.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(RS, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(RS)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(DBConn)
            Else
                DatabaseHelper.CloseDBConnectionEx(DBConn)
            End If
        End If
        ' A tab with no schedule rows shows "No Domain Selected" as its only row.
        If IsEmptyList Then
            grdHosts.RowCount = grdHosts.RowCount + 1
            grdHosts.Rows(grdHosts.RowCount - 1).Cells(0).Value = "No Domain Selected"
        End If
        DatabaseHelper.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Chooses how the host grid for a report tab is filled, based on the tab's host input option.
    ''' Option 0 lists domains or computers from the schedule table, depending on HostType. Option 1
    ''' shows the applied scan profile. Any other value adds nothing.
    ''' </summary>
    Private Sub LoadReportHostRows(ByRef grdHosts As Object, ByRef TabName As String, ByRef ShowScanOption As Boolean, ByRef HostType As NTFSAuditorCommon.mVariables.ReportHostTypeEnum)
        Dim ListType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum
        On Error GoTo ErrorHandler
        Dim InputOption As Short
        Dim ProfileName As String
        Dim InternalTabName As String = ""
        ProfileName = ""
        Cursor.Current = Cursors.WaitCursor
        DatabaseHelper.LockWindowUpdate(grdHosts.Handle.ToInt32())
        InternalTabName = DatabaseHelper.GetInternalTabNameFromDisplayTabName(TabName)
        ' ProfileName and ListType are passed by reference. Their values after this call are what
        ' option 1 hands to AddAppliedScanProfileRow.
        InputOption = DatabaseHelper.GetReportHostInputOption(InternalTabName, String.Empty, True, ProfileName, ListType)
        If InputOption = 0 Then
            If HostType = NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeDomain Then
                LoadDomainsIntoGrid(grdHosts, InternalTabName, ShowScanOption)
            ElseIf HostType = NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeComputer Then
                LoadComputerRows(grdHosts, InternalTabName, ShowScanOption)
            End If
        ElseIf InputOption = 1 Then
            AddAppliedScanProfileRow(grdHosts, InternalTabName, ShowScanOption, ProfileName, ListType)
        End If
' Reached both normally and after an error, so redraw is unlocked and the cursor restored either
' way. The callees also lock and unlock the grid themselves.
ExitHandler:
        DatabaseHelper.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
        Exit Sub
ErrorHandler:
        ' Errors are logged under the module and routine labels given here and are not rethrown.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "PrepareLoadSelectedHostsForReport")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Resets the grid to a single "Applied Scan Profile" column and adds one row holding the
    ''' profile name.
    ''' </summary>
    Private Sub AddAppliedScanProfileRow(ByRef grdHosts As Object, ByRef TabName As String, ByRef ShowScanOption As Boolean, ByRef ProfileName As String, ByRef ListType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)
        Cursor.Current = Cursors.WaitCursor
        DatabaseHelper.LockWindowUpdate(grdHosts.Handle.ToInt32())
        SetGridColumns(grdHosts, False, "Applied Scan Profile")
        grdHosts.RowCount = grdHosts.RowCount + 1
        grdHosts.Rows(grdHosts.RowCount - 1).Cells(0).Value = ProfileName
        DatabaseHelper.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Lists the servers scheduled for a tab in grdHosts, one row per tblSchedules record. It
    ''' follows the same connect, read and close sequence as LoadDomainsIntoGrid but with a server
    ''' header and no scan labels.
    ''' </summary>
    Private Sub LoadComputerRows(ByRef grdHosts As Object, ByRef TabName As String, ByRef ShowScanOption As Boolean)
        Dim IsEmptyList As Boolean
        Dim IsConnected As Boolean
        Dim DBConn As Object = Nothing
        Dim RS As Object = Nothing
        IsConnected = False
        Dim IsOpened As Boolean = False
        Cursor.Current = Cursors.WaitCursor
        DatabaseHelper.LockWindowUpdate(grdHosts.Handle.ToInt32())
        Dim SQLQuery, HostName As String
        SetGridColumns(grdHosts, False)
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            DBConn = CreateObject("ADODB.Connection")
            ' TabName is used as given, so callers must pass the internal tab name;
            ' LoadReportHostRows does.
            SQLQuery = "Select * from tblSchedules where [STab] = " & NTFSAuditorCommon.mGlob.Quotes(TabName)
            IsConnected = NTFSAuditorCommon.mGlob.OpenConnection(DBConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            If IsConnected Then
                RS = CreateObject("ADODB.Recordset")
                IsOpened = NTFSAuditorCommon.mGlob.OpenRecordSet(RS, SQLQuery, DBConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            IsConnected = DatabaseHelper.OpenDBConnectionEx(DBConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            SQLQuery = "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo") & "tblSchedules] where [STab] = " & NTFSAuditorCommon.mGlob.Quotes(TabName)
            If IsConnected Then
                IsOpened = mGlob.OpenRecordsetEx(DBConn, RS, SQLQuery)
            End If
        End If
        If IsConnected Then
            If IsOpened Then
                IsEmptyList = RS.EOF
                Do While Not RS.EOF
                    HostName = RS("Src Name").Value
                    ' Mid from position 2 drops the first character of the stored name; for
                    ' example "ABCDE" is shown as "BCDE".
                    HostName = Mid(HostName, 2)
                    grdHosts.RowCount = grdHosts.RowCount + 1
                    grdHosts.Rows(grdHosts.RowCount - 1).Cells(0).Value = HostName
                    RS.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(RS, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(RS)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(DBConn)
            Else
                DatabaseHelper.CloseDBConnectionEx(DBConn)
            End If
        End If
        ' An empty result shows "No Server Selected" as the only row. A failed open adds no
        ' placeholder.
        If IsEmptyList Then
            grdHosts.RowCount = grdHosts.RowCount + 1
            grdHosts.Rows(grdHosts.RowCount - 1).Cells(0).Value = "No Server Selected"
        End If
        DatabaseHelper.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Only the change to checked acts. It refreshes the schedule summary and switches monthly
    ''' input from the day-of-month spinner to the week and weekday combos. Unchecking leaves the
    ''' controls as they are.
    ''' </summary>
    Private Sub OnMonthlyOptionChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles OptThe.CheckedChanged
        If eventSender.Checked Then

            UpdateScheduleSummary()

            UDMonthDay.Enabled = False
            cboday.Enabled = True
            cboday.BackColor = System.Drawing.SystemColors.Window
            cboWeek.Enabled = True
            cboWeek.BackColor = System.Drawing.SystemColors.Window
        End If

    End Sub

    ''' <summary>
    ''' Double-click resets the description and, for a leaf node only, runs the same handler as the
    ''' criteria settings button.
    ''' </summary>
    Private Sub OnCriteriaSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwCriteriaSettings.DoubleClick
        With tvwCriteriaSettings
            If Not .SelectedNode Is Nothing Then
                txtCriteriaDesc.Text = "Not Applicable"

                If .SelectedNode.GetNodeCount(False) = 0 Then
                    '--- If the selected node is a leaf node
                    '   then perform the equivalent of Settings click
                    '-------------------------------------------------

                    OnCriteriaClick(cmdCriteriaSettings, New System.EventArgs())

                End If

            End If
        End With


    End Sub

    ''' <summary>
    ''' Records on tvwCriteriaSettings whether the latest press used the right button, in the same
    ''' shared _isDirty flag that the domain tree handlers use.
    ''' </summary>
    Private Sub OnReportTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwCriteriaSettings.MouseDown
        ' MouseButtons.Left is &H100000 and Right is &H200000, so the integer division gives 1 for
        ' left and 2 for right.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim x As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        ' Any press other than the right button sets _isDirty back to False.
        _isDirty = (Button = 2)
    End Sub

    ''' <summary>
    ''' Makes the clicked node the selection, including on right click, and shows that report's
    ''' criteria description.
    ''' </summary>
    Private Sub OnReportNodeClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwCriteriaSettings.NodeMouseClick
        Dim TANode As TreeNode
        Dim modName As String

        TANode = e.Node
        ' The settings button is enabled only for leaf nodes; nodes with children act as groups.
        tvwCriteriaSettings.SelectedNode = TANode
        If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) = 0 Then
            cmdCriteriaSettings.Enabled = True
        Else
            cmdCriteriaSettings.Enabled = False
        End If
        modName = TANode.Name
        ShowReportCriteria(modName, _criteriaDescriptions)

    End Sub

    ''' <summary>
    ''' Shows the stored criteria description of the report named modName, or "Not Applicable" when
    ''' there is none, and records both in _accountCache.
    ''' </summary>
    Private Sub ShowReportCriteria(ByRef modName As String, ByRef forms As Collection)
        ' If forms has no entry for modName, the lookup raises and is skipped, msgCont stays empty
        ' and the text keeps "Not Applicable".
        On Error Resume Next

        txtCriteriaDesc.Text = "Not Applicable"

        _accountCache.Initialize()
        _accountCache.ReportName = modName

        Dim msgCont As String
        msgCont = forms(modName).CriteriaDesc
        ' Only the first ten characters are tested, so a description starting with ten spaces,
        ' such as "          Owner", is treated as absent.
        If Len(Trim(VB.Left(msgCont, 10))) > 0 Then
            txtCriteriaDesc.Text = msgCont
            _accountCache.CriteriaDesc = msgCont
        End If


    End Sub


    ''' <summary>
    ''' A double-click right after a right-button press is ignored; otherwise it acts like clicking
    ''' the first domain list button.
    ''' </summary>
    Private Sub OnDomainListButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwDomainReports.DoubleClick
        If _isDirty Then
            Exit Sub
        End If
        OpenReportDialog(cmdDomainList0, New System.EventArgs())


    End Sub

    ''' <summary>
    ''' Same right-button test as OnReportTreeMouseDown, applied to tvwDomainReports, so a right
    ''' click blocks the double-click dialog above.
    ''' </summary>
    Private Sub OnCriteriaTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwDomainReports.MouseDown
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim x As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isDirty = (Button = 2)
    End Sub

End Class
End Namespace
