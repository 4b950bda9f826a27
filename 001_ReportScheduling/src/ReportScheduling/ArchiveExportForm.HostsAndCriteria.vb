' Fills the archive export form's report, domain, server and criteria views from the back-end
' schedule store, and reacts to clicks on those views. A click on a node in the domain or server
' report tree goes to LoadSelectedHosts. That method asks how hosts were supplied for the tab and
' hands off to the domain, server or scan-profile loader, each of which resets the grid through
' PrepareGridColumns and appends rows. The mouse-down handlers share _isLoading: a right press
' sets it, and the click and double-click handlers on the domain and server trees then return
' early. Checking report nodes, whether by the user or by LoadScheduledReports, drives the
' recursive checked-node scans that enable Next. Clicks in the criteria tree pull description text
' from _criteriaCache into txtCriteriaDesc.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.Office.Application.WindowsManagement
Imports Pelvera.Office.Application
Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

#Region "Constants"

#End Region
#Region "Procedures"
    ''' <summary>
    ''' Ticks each node in tvwReports whose Name matches a "Report Name" row of tblScheduledReports
    ''' and replays a click on it, so the tree mirrors the stored schedule. Under On Error Resume
    ''' Next, a row with no matching node makes the (0) index fail, objTreeNode keeps the Nothing it
    ''' was reset to on this pass, and the row is skipped. If the store or recordset fails to open,
    ''' the tree is left as it was.
    ''' </summary>
    Private Sub LoadScheduledReports(Optional ByRef strOption As String = "unchecked")
        On Error Resume Next
        Dim varConn As Object
        Dim varRS As Object
        varConn = CreateObject("ADODB.Connection")
        If OpenBackEndStore(varConn, "TempScheduleInfo") Then
            varRS = CreateObject("ADODB.Recordset")
            If OpenRecordSet(varRS, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblScheduledReports]", varConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                With varRS
                    Do While Not .EOF
                        Dim objTreeNode As System.Windows.Forms.TreeNode = Nothing
                        objTreeNode = tvwReports.Nodes.Find(CStr(varRS("Report Name").Value), True)(0)
                        If Not objTreeNode Is Nothing Then
                            ' Setting Checked in code raises tvwReports.AfterCheck, so
                            ' OnReportNodeSelected re-evaluates cmdNext for each ticked row before
                            ' the click is replayed.
                            objTreeNode.Checked = True
                            ' MouseButtons.None with zero coordinates makes a synthetic click, and
                            ' the handler receives the node as if the user had clicked it.
                            OnReportTreeNodeMouseClick(tvwReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objTreeNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                        End If
                        .MoveNext()
                    Loop
                    Call CloseRecordset(varRS, True)
                End With
            End If
            CloseConnection(varConn)
        End If

    End Sub
    ''' <summary>
    ''' Returns True when any node at any depth is checked and its text is not a root by
    ''' IsRootNode_Builtin. Checked roots do not count, but their subtrees are still searched, and
    ''' the walk stops at the first hit.
    ''' </summary>
    Private Function HasCheckedBuiltinNode(ByRef treeView As System.Windows.Forms.TreeView) As Boolean

        HasCheckedBuiltinNode = False
        For Each TreeNode As TreeNode In treeView.Nodes
            If Not IsRootNode_Builtin(TreeNode.Text) AndAlso TreeNode.Checked Then
                HasCheckedBuiltinNode = True
                Exit For
            Else
                ' Passing the same top-level node in re-tests it, which gives False again, and
                ' then descends into its children.
                ScanCheckedBuiltinNodes(TreeNode, HasCheckedBuiltinNode)
            End If
            If HasCheckedBuiltinNode Then
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Same search as HasCheckedBuiltinNode but judges roots with IsRootNode; OnReportNodeSelected
    ''' uses it for every category except domain user resource reports.
    ''' </summary>
    Private Function HasCheckedNode(ByRef treeView As System.Windows.Forms.TreeView) As Boolean

        HasCheckedNode = False
        For Each TreeNode As TreeNode In treeView.Nodes
            If Not IsRootNode(TreeNode.Text) AndAlso TreeNode.Checked Then
                HasCheckedNode = True
                Exit For
            Else
                ScanCheckedNodes(TreeNode, HasCheckedNode)
            End If
            If HasCheckedNode Then
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Depth-first search in which bChecked is ByRef and shared across the recursion, so once any
    ''' level sets it each parent loop exits at its next test. It is only ever set to True here, so
    ''' callers must pass it in as False.
    ''' </summary>
    Private Sub ScanCheckedBuiltinNodes(ByVal treeNode As System.Windows.Forms.TreeNode, ByRef bChecked As Boolean)
        Dim tNode As System.Windows.Forms.TreeNode
        If Not IsRootNode_Builtin(treeNode.Text) AndAlso treeNode.Checked Then
            bChecked = True
        Else
            For Each tNode In treeNode.Nodes
                ScanCheckedBuiltinNodes(tNode, bChecked)
                If bChecked Then
                    Exit For
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Same as ScanCheckedBuiltinNodes but with IsRootNode; once a match is found, Exit Sub returns
    ''' before the children are visited.
    ''' </summary>
    Private Sub ScanCheckedNodes(ByVal treeNode As System.Windows.Forms.TreeNode, ByRef bChecked As Boolean)
        Dim tNode As System.Windows.Forms.TreeNode
        If Not IsRootNode(treeNode.Text) AndAlso treeNode.Checked Then
            bChecked = True
            Exit Sub
        End If
        For Each tNode In treeNode.Nodes
            ScanCheckedNodes(tNode, bChecked)
            If bChecked Then
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' level sets how far the search reaches: 0 checks only the node itself, 1 adds its direct
    ''' children, and 2 or more adds grandchildren and also continues through the node's following
    ''' siblings with their children and grandchildren. Example: at level 1, an unchecked node whose
    ''' only child is unchecked but has a checked child returns False, while at level 2 it returns
    ''' True.
    ''' </summary>
    Private Function IsNodeOrChildChecked(ByVal objTreeNode As System.Windows.Forms.TreeNode, Optional ByVal level As Short = 3) As Boolean
        Dim bChecked, bSubChecked As Boolean
        Dim tempNode As System.Windows.Forms.TreeNode
        tempNode = objTreeNode
        If tempNode.Checked Then
            IsNodeOrChildChecked = True
            Exit Function
        Else
            bChecked = False
            ' The outer loop walks tempNode and, when level >= 2, its next siblings, stopping at
            ' the end of the sibling list or at the first checked node found.
            Do Until tempNode Is Nothing Or bChecked
                If tempNode.GetNodeCount(False) > 0 And level >= 1 Then
                    Dim tempSNode As TreeNode
                    tempSNode = tempNode.FirstNode
                    Do Until tempSNode Is Nothing Or bChecked
                        bChecked = tempSNode.Checked
                        If (Not bChecked) And (tempSNode.GetNodeCount(False) > 0) And (level >= 2) Then
                            Dim tSNode As TreeNode
                            tSNode = tempSNode.FirstNode
                            Do Until tSNode Is Nothing Or bChecked
                                bChecked = tSNode.Checked
                                tSNode = tSNode.NextNode
                            Loop
                        Else
                            ' Reached when the child was checked or cannot be descended into; it
                            ' re-reads that same child, so bChecked keeps the value already read
                            ' for it.
                            bChecked = tempSNode.Checked
                        End If
                        tempSNode = tempSNode.NextNode
                    Loop
                Else
                    ' A childless node, or any node at level 0, is judged by its own check state.
                    bChecked = tempNode.Checked
                End If
                If level >= 2 Then
                    tempNode = tempNode.NextNode
                Else
                    Exit Do
                End If
            Loop
            IsNodeOrChildChecked = bChecked
        End If

    End Function

    ''' <summary>
    ''' The grid is late-bound under Option Strict Off, so any grid object exposing ColumnCount and
    ''' Columns can be passed. Dropping ColumnCount to 0 before setting it to 1 discards the old
    ''' columns and their rows, so each loader starts from a blank single-column grid. A strHeader
    ''' that ISEmpty does not treat as empty overrides the Domain or Server default header.
    ''' </summary>
    Private Sub PrepareGridColumns(ByRef objDataGrid As Object, ByRef bDomain As Boolean, Optional ByRef strHeader As String = "")
        With objDataGrid
            .ColumnCount = 0
            .ColumnCount = 1
            If ISEmpty(strHeader) Then
                If bDomain Then
                    .Columns(0).HeaderText = "Domain Name"
                Else
                    .Columns(0).HeaderText = "Server Name"
                End If
            Else
                .Columns(0).HeaderText = strHeader
            End If
        End With
    End Sub

    ''' <summary>
    ''' Lists the source names stored in tblSchedules for the tab whose internal name
    ''' GetInternalTabNameFromDisplayTabName derives from strTabCaption, one row per record. When
    ''' bAllDomains is set, each name is suffixed with FullScanLabel if GetDomainScanOption returns
    ''' 0 and with RestrictedScanLabel otherwise, except on the Domains-Trust tab.
    ''' </summary>
    Private Sub LoadDomainGrid(ByRef objDataGrid As System.Windows.Forms.DataGridView, ByRef strTabCaption As String, ByRef bAllDomains As Boolean)
        Dim bEmptyResultSet As Boolean
        Dim DomainScanOption As Short
        Dim ReportCriteria As String
        Dim objConn As Object
        Dim objRS As Object
        Dim strQry, strSTab As String
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' LockWindowUpdate stops the grid repainting while rows are added one by one; the matching
        ' LockWindowUpdate(0) below releases it.
        LockWindowUpdate((objDataGrid.Handle.ToInt32))
        PrepareGridColumns(objDataGrid, True)

        objConn = CreateObject("ADODB.Connection")
        strSTab = GetInternalTabNameFromDisplayTabName(strTabCaption)
        strQry = "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblSchedules] where [STab] = " & Quotes(strSTab)
        If OpenBackEndStore(objConn, "TempScheduleInfo") Then
            objRS = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objRS, strQry, objConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                With objRS
                    ' This flag is only set when the recordset opened; if the store or recordset
                    ' fails to open, it stays False and no placeholder row is added.
                    bEmptyResultSet = .EOF
                    Do While Not .EOF
                        If bAllDomains Then
                            ReportCriteria = objRS("Src Name").Value
                            DomainScanOption = GetDomainScanOption(ReportCriteria, strSTab, "", True)
                            If objRS("STab").Value <> "Domains-Trust" Then
                                ReportCriteria = ReportCriteria & " " & IIf(DomainScanOption = 0, FullScanLabel, RestrictedScanLabel)
                            End If
                            ' Every loader here appends a row by growing RowCount by one and
                            ' writing into the last row.
                            objDataGrid.RowCount = objDataGrid.RowCount + 1
                            objDataGrid.Rows(objDataGrid.RowCount - 1).Cells(0).Value = ReportCriteria
                        Else
                            objDataGrid.RowCount = objDataGrid.RowCount + 1
                            objDataGrid.Rows(objDataGrid.RowCount - 1).Cells(0).Value = objRS("Src Name").Value
                        End If
                        .MoveNext()
                    Loop
                    Call CloseRecordset(objRS, True)
                End With
            End If
            CloseConnection(objConn)
        End If

        ' A result that opened but holds no records gives a single "No Domain Selected" row
        ' instead of an empty grid.
        If bEmptyResultSet Then
            objDataGrid.RowCount = objDataGrid.RowCount + 1
            objDataGrid.Rows(objDataGrid.RowCount - 1).Cells(0).Value = "No Domain Selected"
        End If

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub

    End Sub

    ''' <summary>
    ''' Picks the loader for the grid from how hosts were supplied for this tab, using the option
    ''' GetReportHostInputOption returns; that call also fills nATHOption and htOptionOut through
    ''' ByRef. Network input goes to LoadDomainGrid or LoadServerRows according to ReportHostType,
    ''' scan-profile input shows nATHOption through LoadAppliedScanProfile, and any other option
    ''' leaves the grid untouched.
    ''' </summary>
    Private Sub LoadSelectedHosts(ByRef objDataGrid As Object, ByRef strTabCaption As String, ByRef bAllHosts As Boolean, ByRef ReportHostType As NTFSAuditorCommon.mVariables.ReportHostTypeEnum)
        On Error GoTo e_Err
        Dim DomainScanOption As Short
        Dim nATHOption As String = ""
        Dim htOptionOut As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        LockWindowUpdate((objDataGrid.Handle.ToInt32))

        ' The conversion happens once here, and the loaders receive this internal name in their
        ' strTabCaption parameter.
        Dim strSTab As String = GetInternalTabNameFromDisplayTabName(strTabCaption)

        DomainScanOption = GetReportHostInputOption(strSTab, "", True, nATHOption, htOptionOut)

        If DomainScanOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            If ReportHostType = NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeDomain Then
                LoadDomainGrid(objDataGrid, strSTab, bAllHosts)
            ElseIf ReportHostType = NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeComputer Then
                LoadServerRows(objDataGrid, strSTab, bAllHosts)
            End If
        ElseIf DomainScanOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
            LoadAppliedScanProfile(objDataGrid, strSTab, bAllHosts, nATHOption, htOptionOut)
        End If
' Both the normal path and the error path end here, so the redraw lock and the wait cursor are
' released even when a loader raises an error.
e_Exit:
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub
e_Err:
        ' The error is logged under the form and procedure labels given here, and control then
        ' resumes at e_Exit for cleanup.
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "PrepareLoadSelectedHostsForReport")
        Resume e_Exit

    End Sub

    ''' <summary>
    ''' Shows a single row holding HostInput under an "Applied Scan Profile" header. The store is
    ''' not queried, because the scan-profile text already came back from GetReportHostInputOption.
    ''' </summary>
    Private Sub LoadAppliedScanProfile(ByRef objDataGrid As Object, ByRef strTabCaption As String, ByRef bAllDomains As Boolean, ByRef HostInput As String, ByRef htOptionOut As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)
        Dim objConn As Object
        Dim objRS As Object
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        LockWindowUpdate((objDataGrid.Handle.ToInt32))

        PrepareGridColumns(objDataGrid, False, "Applied Scan Profile")

        objDataGrid.RowCount = objDataGrid.RowCount + 1
        objDataGrid.Rows(objDataGrid.RowCount - 1).Cells(0).Value = HostInput

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub
    End Sub


    ''' <summary>
    ''' Runs the same query as LoadDomainGrid but uses strTabCaption directly as the STab value,
    ''' with no caption-to-internal conversion, so callers must pass the internal tab name.
    ''' </summary>
    Private Sub LoadServerRows(ByRef objDataGrid As Object, ByRef strTabCaption As String, ByRef bAllServers As Boolean)
        Dim bEmptyResultSet As Boolean
        Dim objConn As Object
        Dim objRS As Object
        Dim strQry, strTabCaptionLocal As String
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        LockWindowUpdate((objDataGrid.Handle.ToInt32))

        PrepareGridColumns(objDataGrid, False)
        objConn = CreateObject("ADODB.Connection")
        strQry = "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblSchedules] where [STab] = " & Quotes((strTabCaption))
        If OpenBackEndStore(objConn, "TempScheduleInfo") Then
            objRS = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objRS, strQry, objConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                With objRS
                    bEmptyResultSet = .EOF
                    Do While Not .EOF
                        strTabCaptionLocal = objRS("Src Name").Value
                        ' Mid from position 2 drops the first character of each stored source name
                        ' before display, so a stored value "ABC" is shown as "BC".
                        strTabCaptionLocal = Mid(strTabCaptionLocal, 2)
                        objDataGrid.RowCount = objDataGrid.RowCount + 1
                        objDataGrid.Rows(objDataGrid.RowCount - 1).Cells(0).Value = strTabCaptionLocal
                        .MoveNext()
                    Loop
                    Call CloseRecordset(objRS, True)
                End With
            End If
            CloseConnection(objConn)
        End If

        ' As with domains, only a result that opened but holds no records gives the "No Server
        ' Selected" row.
        If bEmptyResultSet Then
            objDataGrid.RowCount = objDataGrid.RowCount + 1
            objDataGrid.Rows(objDataGrid.RowCount - 1).Cells(0).Value = "No Server Selected"
        End If

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub
    End Sub
#End Region

    ''' <summary>
    ''' Acts only when OptThe becomes checked, reading eventSender.Checked late-bound under Option
    ''' Strict Off. After refreshing the summary, it disables UDMonthDay and enables the day and
    ''' week combos with the normal window background.
    ''' </summary>
    Private Sub OnDayCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptThe.CheckedChanged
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
    ''' A double-click on the criteria tree resets txtCriteriaDesc to "Not Applicable" and, on a
    ''' leaf, runs OnCriteriaClick as if cmdCriteriaSettings were pressed; with no node selected it
    ''' does nothing.
    ''' </summary>
    Private Sub ResetCriteriaDescription(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwCriteriaSettings.DoubleClick
        Dim nodx As TreeNode
        nodx = tvwCriteriaSettings.SelectedNode
        If nodx Is Nothing Then
        Else
            txtCriteriaDesc.Text = "Not Applicable"
            If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) = 0 Then
                OnCriteriaClick(cmdCriteriaSettings, New System.EventArgs())
            End If
        End If
    End Sub

    Private Sub OnCriteriaSettingsMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwCriteriaSettings.MouseDown
        ' The MouseButtons values are Left &H100000, Right &H200000 and Middle &H400000, so
        ' integer division gives 1, 2 or 4. A right press gives 2 and sets _isLoading to True, and
        ' any other button sets it to False.
        Dim nButton As Short = eventArgs.Button \ &H100000
        Dim nShift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim fX As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim fY As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        ' _isLoading is the same flag the domain and server tree handlers test; MouseDown fires
        ' before the click and double-click events, so the flag reflects the button of the current
        ' click.
        _isLoading = nButton = 2
    End Sub

    ''' <summary>
    ''' Setting SelectedNode explicitly makes a click with any button, including the right one, move
    ''' the selection that the double-click handler reads. The settings button is enabled only for
    ''' leaf nodes.
    ''' </summary>
    Private Sub OnCriteriaNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwCriteriaSettings.NodeMouseClick
        Dim nodx As TreeNode = eventArgs.Node
        tvwCriteriaSettings.SelectedNode = nodx
        If tvwCriteriaSettings.SelectedNode.GetNodeCount(False) = 0 Then
            cmdCriteriaSettings.Enabled = True
        Else
            cmdCriteriaSettings.Enabled = False
        End If
        ' The node's Name is the key into _criteriaCache.
        Call LoadCriteriaDescription(nodx.Name, _criteriaCache)
    End Sub


    ''' <summary>
    ''' On Error Resume Next covers a key missing from the collection: Item fails, strCriteriaDesc
    ''' stays empty and the text stays "Not Applicable". _currentReport is reset and named before
    ''' the lookup, so it is renamed even when no description is found, and CriteriaDesc is set only
    ''' for non-blank text.
    ''' </summary>
    Private Sub LoadCriteriaDescription(ByRef strReportName As String, ByRef objColObjectDefArr As Collection)
        Dim strCriteriaDesc As String
        On Error Resume Next
        txtCriteriaDesc.Text = "Not Applicable"
        _currentReport.Initialize()
        _currentReport.ReportName = strReportName
        strCriteriaDesc = objColObjectDefArr.Item(strReportName).CriteriaDesc
        If Len(Trim(strCriteriaDesc)) > 0 Then
            txtCriteriaDesc.Text = strCriteriaDesc
            _currentReport.CriteriaDesc = strCriteriaDesc
        End If
    End Sub

    Private Sub OnDomainListPrimaryClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwDomainReports.DoubleClick
        ' A right double-click is ignored because OnDomainListMouseDown set the flag; any other
        ' double-click acts like a press of cmdDomainList0.
        If _isLoading Then Exit Sub
        OnSelectReportClick(cmdDomainList0, New System.EventArgs())
    End Sub

    Private Sub OnDomainListMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwDomainReports.MouseDown
        Dim nButton As Short = eventArgs.Button \ &H100000
        Dim nShift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim fX As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim fY As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        ' Decodes the button the same way as the criteria tree, setting _isLoading on a right
        ' press and clearing it otherwise, which gates this tree's click and double-click
        ' handlers.
        _isLoading = nButton = 2
    End Sub

    ''' <summary>
    ''' For standard reports the node's Text is passed and bAllHosts is True, so domain rows get
    ''' scan labels; otherwise the node's Name is passed and the names are listed without labels.
    ''' </summary>
    Private Sub OnDomainNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomainReports.NodeMouseClick
        Dim nodx As TreeNode = eventArgs.Node
        If _isLoading Then Exit Sub
        If _isStandardReport Then
            LoadSelectedHosts(grdDomains, nodx.Text, _isStandardReport, NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeDomain)
        Else
            LoadSelectedHosts(grdDomains, nodx.Name, _isStandardReport, NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeDomain)
        End If
    End Sub

    Private Sub OnDomainListSecondaryClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwServerReports.DoubleClick
        ' The server tree's double-click is routed to OnSelectReportClick with cmdDomainList1 as
        ' the sender.
        If _isLoading Then Exit Sub
        OnSelectReportClick(cmdDomainList1, New System.EventArgs())
    End Sub

    Private Sub OnServerListMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwServerReports.MouseDown
        Dim nButton As Short = eventArgs.Button \ &H100000
        Dim nShift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim fX As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim fY As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        ' Uses the same button decoding, here gating the server tree's handlers.
        _isLoading = nButton = 2
    End Sub

    ''' <summary>
    ''' Both branches pass the node's Name, and _isStandardReport only changes the bAllHosts
    ''' argument that LoadServerRows receives.
    ''' </summary>
    Private Sub OnServerNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwServerReports.NodeMouseClick
        Dim nodx As TreeNode = eventArgs.Node
        If _isLoading Then Exit Sub
        If _isStandardReport Then
            LoadSelectedHosts(grdServers, nodx.Name, _isStandardReport, NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeComputer)
        Else
            LoadSelectedHosts(grdServers, nodx.Name, _isStandardReport, NTFSAuditorCommon.mVariables.ReportHostTypeEnum.ReportHostTypeComputer)
        End If
    End Sub

    ''' <summary>
    ''' Runs after every check change, including those made in code by LoadScheduledReports. Next
    ''' stays enabled only while some non-root report is checked, with roots judged by
    ''' IsRootNode_Builtin for the domain user resource category and by IsRootNode for all other
    ''' categories.
    ''' </summary>
    Private Sub OnReportNodeSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwReports.AfterCheck
        Dim iCat As ReportCategory = GetSelectedCategory()
        If iCat = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
            cmdNext.Enabled = HasCheckedBuiltinNode(tvwReports)
        Else
            cmdNext.Enabled = HasCheckedNode(tvwReports)
        End If
    End Sub

    ''' <summary>
    ''' Handles BeforeExpand without setting eventArgs.Cancel, so expansion always goes ahead.
    ''' </summary>
    Private Sub OnReportsTreeBeforeSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvwReports.BeforeExpand
    End Sub
End Class
End Namespace
