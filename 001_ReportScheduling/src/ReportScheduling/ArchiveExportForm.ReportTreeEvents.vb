' Toggles check marks in the report tree, keeps a running count of checked reports that decides
' whether Next is enabled, and writes per-report criteria into the temporary schedule store. The
' key-down and node-click handlers share _isNavigating: key-down sets it from
' IgnoreKeyboardInputForNodeSelection, and the next node click clears it and returns without
' toggling anything. For non-report nodes, a check change is pushed down through SetChildNodes and
' up through SetParentNode. LoadReportCriteria walks a node's children, picks stored or default
' criteria for each, and hands them through SaveReportCriteria to DatabaseHelper.
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form

    Private Sub OnReportTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwReports.KeyDown
        ' Dividing KeyData by &H10000 moves the modifier bits down, so Shift gives 1, Control 2
        ' and Alt 4.
        Dim KeyCode As Short = eventArgs.KeyCode, ShiftKeyState As Short = eventArgs.KeyData \ &H10000, tvwNode As System.Windows.Forms.TreeNode
        ' Cleared on every key press, so a flag left over from an earlier key cannot swallow a
        ' later click.
        _isNavigating = False
        If Not tvwReports.SelectedNode Is Nothing Then
            If Not tvwReports.SelectedNode.ImageKey = "Report" Then
                _isNavigating = IgnoreKeyboardInputForNodeSelection(KeyCode)
                If Not _isNavigating Then
                    KeyCode = 0
                    tvwNode = tvwReports.SelectedNode
                    tvwNode.Checked = IIf(tvwNode.Checked, False, True)
                    If tvwNode.GetNodeCount(False) = 0 Then 'If the node has no children
                        SetParentNode(tvwNode)
                    Else
                        ' The parentheses pass Checked by value, so SetChildNodes cannot write
                        ' back into the node's property.
                        SetChildNodes(tvwNode, (tvwNode.Checked))
                        If Not tvwNode.Parent Is Nothing Then
                            SetParentNode(tvwNode)
                        End If
                    End If
                    tvwNode.Checked = IIf(tvwNode.Checked, False, True)
                End If
            End If
        End If
    End Sub

    Private Sub OnReportTreeNodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwReports.NodeMouseClick
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node, ChildCount As Short
        ' Consumes the flag set by the key-down handler, so exactly one following click is
        ' ignored.
        If _isNavigating Then
            _isNavigating = False
            Exit Sub
        End If
        _isCriteriaValid = True
        If Not Node.ImageKey = "Report" Then
            ' A leaf stands for one report, so checking it moves the count by one, e.g. from 3 to
            ' 4.
            If Node.GetNodeCount(False) = 0 Then
                SetParentNode(Node)
                If Node.Checked Then
                    _checkedReportCount = _checkedReportCount + 1
                Else
                    _checkedReportCount = _checkedReportCount - 1
                End If
            Else
                ' SetChildNodes returns how many children it affected, and the count moves by that
                ' amount, e.g. checking a folder that returns 5 raises 2 to 7 and unchecking it
                ' lowers it back to 2.
                ChildCount = SetChildNodes(Node, (Node.Checked))
                If Not Node.Parent Is Nothing Then
                    SetParentNode(Node)
                End If
                If Node.Checked Then
                    _checkedReportCount = _checkedReportCount + ChildCount
                Else
                    _checkedReportCount = _checkedReportCount - ChildCount
                End If
            End If
        Else
            ' Clicking a Report node only focuses the tree and selects the node; check state and
            ' count are left alone.
            tvwReports.Focus()
            tvwReports.SelectedNode = Node
        End If

        UpdateNextButtonState()

    End Sub

    ''' <summary>
    ''' In step 1 the Next button depends on the tree mode; steps 2 to 7 always enable it, and any
    ''' other step leaves it as it is.
    ''' </summary>
    Private Sub UpdateNextButtonState()
        Dim SelectedCategory As ReportCategory
        Select Case _currentStep
            Case 1
                If Not _isStandardReport Then
                    SelectedCategory = GetSelectedCategory()
                    ' Disabled first, so a category not listed below keeps Next disabled.
                    cmdNext.Enabled = False
                    Select Case SelectedCategory
                        Case ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS
                            cmdNext.Enabled = HasCheckedBuiltinNode(tvwReports)
                        Case ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS
                            cmdNext.Enabled = True
                    End Select
                Else
                    cmdNext.Enabled = HasCheckedNode(tvwReports)
                End If
            Case 2, 3, 4, 5, 6, 7
                cmdNext.Enabled = True

        End Select
    End Sub

    ''' <summary>
    ''' If the store cannot be opened, nothing is written. Each child's Name minus "Report" must be
    ''' numeric: "Report150" is flagged as selected (between 100 and 300), "Report50" is saved
    ''' without the flag, and "Report300" or higher is skipped.
    ''' </summary>
    Private Sub LoadReportCriteria(ByRef Node As Object)
        Dim Siblings As Boolean, CriteriaDesc As String, UserNameCriteriaExists As Boolean, Reports As Object
        Dim ReportID As String, RecCountReport As Short, IsItemSelected As Boolean
        Dim PosAtSign As Short, Criteria As Object = Nothing, Criteria2 As Object = Nothing
        Dim ConnectionObject As Object = Nothing

        ConnectionObject = CreateObject("ADODB.Connection")
        If OpenBackEndStore(ConnectionObject, "TempScheduleInfo") Then
            Reports = New NTFSAuditorManager.Reports
            'UPGRADE_NOTE: Object Reports may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            Reports.GObj_DataHandler = GObj_DataHandler

            For RecCountReport = 0 To Node.Nodes.Count - 1
                ReportID = Node.Nodes(RecCountReport).Name
                PosAtSign = CShort(Replace(ReportID, "Report", ""))
                IsItemSelected = False
                If PosAtSign > 100 And PosAtSign < 300 Then IsItemSelected = True

                If PosAtSign < 300 Then
                    GObj_DataHandler.GStr_Tab = "Reports-" & ReportID
                    ' Existing rows in tblCriteria1 for this report mean stored criteria are
                    ' loaded; otherwise defaults are used. Siblings is always the opposite of this
                    ' result.
                    UserNameCriteriaExists = HasData("Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblCriteria1] where [ReportID] = " & Quotes(ReportID), BackEndDbName("TempScheduleInfo"))
                    Siblings = Not UserNameCriteriaExists
                    If Not UserNameCriteriaExists Then
                        Criteria = VB6.CopyArray(Reports.GetCriteria1)
                    Else
                        GetCriteriaSettings(ReportID, Criteria, Nothing, "2")
                    End If

                    ' Declared with an initializer inside the loop, so it is reset to False for
                    ' every report.
                    Dim Criteria2Required As Boolean = False
                    If Reports.IsCriteria2Required(ReportID) Then
                        Criteria2Required = True
                        If Not UserNameCriteriaExists Then
                            Criteria2 = VB6.CopyArray(Reports.GetCriteria2)
                            If IsItemSelected Then
                                ' For selected reports, the first default entry gets a ".."
                                ' prefix; CopyArray means the prefix goes on a copy, not on the
                                ' array held by Reports.
                                Criteria2(0) = ".." & Criteria2(0)
                            End If
                        Else
                            GetCriteriaSettings(ReportID, Nothing, Criteria2, "1")
                        End If
                    End If

                    If Not Criteria2Required Then
                        ' Both branches build the description the same way; they differ only in
                        ' whether Criteria2 is passed to the save.
                        CriteriaDesc = Reports.GetCriteriaDescription(ReportID, Criteria, Criteria2, Siblings)
                        SaveReportCriteria(ConnectionObject, ReportID, Criteria, Siblings, CriteriaDesc)
                    Else
                        CriteriaDesc = Reports.GetCriteriaDescription(ReportID, Criteria, Criteria2, Siblings)
                        SaveReportCriteria(ConnectionObject, ReportID, Criteria, Siblings, CriteriaDesc, Criteria2)
                    End If
                End If
            Next

            ' One connection serves all children and is closed only after the loop.
            CloseConnection(ConnectionObject)
            'UPGRADE_NOTE: Object Reports may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            Reports = Nothing
            'UPGRADE_NOTE: Object Criteria may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            Criteria = Nothing
            'UPGRADE_NOTE: Object Criteria2 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            Criteria2 = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Adds the store's table prefix and the form's _criteriaCache to the call on DatabaseHelper.
    ''' </summary>
    Private Sub SaveReportCriteria(ByRef ConnectionObject As Object, ByRef ReportID As String, ByRef Criteria As Object, ByRef UseCriteria As Boolean, ByRef CriteriaDesc As String, Optional ByRef Criteria2 As Object = Nothing, Optional ByRef CustomList As Object = Nothing)
        DatabaseHelper.SaveReportCriteria(ConnectionObject, ReportID, Criteria, UseCriteria, CriteriaDesc, BackEndTablePrefix("TempScheduleInfo"), _criteriaCache, Criteria2, CustomList)
    End Sub

    ''' <summary>
    ''' When KeepParentText is True, the texts are never read from the nodes, so every
    ''' SaveScheduledReport call receives the values they were initialized with.
    ''' </summary>
    Private Sub ProcessChildNodes(ByRef Node As Object, ByRef KeepParentText As Boolean, ByRef IsScheduled As Boolean)
        Dim RecCount As Short, NodeText As String = "", ParentText As String = ""

        For RecCount = 0 To Node.Nodes.Count - 1
            If Not KeepParentText Then
                NodeText = Node.Nodes(RecCount).Text
                ParentText = NodeText
            End If
            SaveScheduledReport(Node.Nodes(RecCount).Name, KeepParentText, IsScheduled, NodeText, ParentText)
        Next RecCount
    End Sub

End Class
End Namespace
