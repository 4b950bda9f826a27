' Edits the Criteria1 and Criteria2 selections of one scheduled report held in gReportSettings. On
' load, GetReportsCriteria1 fills the option trees and picks which Criteria2 tree is shown from
' the number in the report name, then GetReportsCriteria2Info checks the nodes that match the
' saved settings; both methods key nodes by lowercase text. OK runs Verify_Criteria_Selection,
' then UpdateReportsCriteria writes pipe-joined selections back and sets IsDirty, while Cancel
' clears IsDirty. For reports numbered 101 to 299 the second tree lists accounts, extended from
' tbltCustomList and by the group dialog, and tagged entries can be removed from both the tree and
' the temp database.
Option Explicit On

Imports NTFSAuditorCommon
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class CriteriaSettingsForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared with the caller and must be set before the form loads: ReportName drives every
    ''' lookup, and OK or Cancel write the results and IsDirty back into it.
    ''' </summary>
    Public gReportSettings As ReportExportSettings
    ''' <summary>
    ''' Builds the Criteria1 option list, sets which Criteria2 controls are visible, and fills the
    ''' visible Criteria2 tree, adding stored custom-list rows for account reports; it only loads
    ''' options, and checking saved choices is left to GetReportsCriteria2Info.
    ''' </summary>
    Private Sub GetReportsCriteria1(ByRef nReportName As String)
        Dim StartPos As Short
        Dim reportManager As Object
        Dim MyArr() As String
        Dim GrobjTreeNode As System.Windows.Forms.TreeNode
        Dim Result As Boolean
        Dim Res As Boolean
        Dim customListRecordset As Object
        Dim customListConnection As Object
        Dim ParentNode As System.Windows.Forms.TreeView
        customListConnection = Nothing
        customListRecordset = Nothing

        Dim bIsCriteriaRequired As Boolean
        Dim nReportNo As Int16
        ParentNode = Nothing
        GrobjTreeNode = Nothing
        Res = False
        Result = False

        '--- Load Report's Criteria1 Info into Temp tvwCriteria1 treeview
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Me.tvwCriteria1.Nodes.Clear()

        reportManager = New NTFSAuditorManager.Reports
        reportManager.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        ' Sets shared state on the global data handler before any reportManager call;
        ' GetReportsCriteria2Info sets the same value.
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & nReportName

        txtReportName.Text = reportManager.GetReportName(gReportSettings.ReportName)
        MyArr = CType(VB6.CopyArray(reportManager.GetCriteria1), String())
        For StartPos = 0 To CShort(UBound(MyArr))
            ' The key is the lowercased text, so later lookups through Nodes.Item(LCase(...)) and
            ' RemoveByKey match regardless of the stored case.
            Me.tvwCriteria1.Nodes.Add(VB.LCase(MyArr(StartPos)), MyArr(StartPos))
        Next StartPos
        MyArr = Nothing
        Me.lblCriteria1.Text = reportManager.GetCriteria1Caption

        bIsCriteriaRequired = reportManager.IsCriteria2Required(nReportName)
        ' The report number comes from the name, e.g. "Report205" becomes 205 and selects the
        ' accounts tree; 100 and anything from 300 up fall to the branch that hides both Criteria2
        ' areas.
        nReportNo = CShort(Replace(nReportName, "Report", ""))
        ' Both helpers set lblCriteria2, so the second call wins: below 100 the label follows
        ' bIsCriteriaRequired, and from 101 to 299 it is shown.
        If nReportNo < 100 Then
            EnableDisable_Exclude_GrpTree(False)
            EnableDisable_Criteria_Settings(bIsCriteriaRequired)
        ElseIf (nReportNo > 100 And nReportNo < 300) Then
            EnableDisable_Criteria_Settings(False)
            EnableDisable_Exclude_GrpTree(True)
        Else
            EnableDisable_Criteria_Settings(False)
            EnableDisable_Exclude_GrpTree(False)
        End If
        Dim IsCriteria2Treeview As Boolean = False
        If nReportNo < 100 Then
            ParentNode = tvwCriteria2
        ElseIf (nReportNo > 100 And nReportNo < 300) Then
            ParentNode = tvwAccounts
            IsCriteria2Treeview = True
        End If
        ' For 100 or from 300 up no tree is chosen and nothing is cleared.
        If Not ParentNode Is Nothing Then ParentNode.Nodes.Clear()


        If bIsCriteriaRequired Then
            MyArr = CType(VB6.CopyArray(reportManager.GetCriteria2), String())
            For StartPos = 0 To CShort(UBound(MyArr))
                Dim gvTempStr As String = VB.LCase(MyArr(StartPos))
                ParentNode.Nodes.Add(gvTempStr, MyArr(StartPos))
            Next StartPos
            fraCriteria2.Text = reportManager.GetCriteria2Caption
            lblCriteria2.Text = reportManager.GetCriteria2Caption
        End If

        If IsCriteria2Treeview Then
            ' The custom list lives in the TempScheduleInfo database, reached through different
            ' helpers for an MDB or SQL back end.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                customListConnection = CreateObject("ADODB.Connection")
                customListRecordset = CreateObject("ADODB.Recordset")

                Result = NTFSAuditorCommon.mGlob.OpenConnection(customListConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
                If Result Then
                    Res = NTFSAuditorCommon.mGlob.OpenRecordSet(customListRecordset, "Select * from tbltCustomList where ReportID = " & NTFSAuditorCommon.mGlob.Quotes(nReportName), customListConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                Result = DatabaseHelper.OpenDBConnectionEx(customListConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                Dim TableResName As String = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
                ' On SQL the table name is prefixed with the resource name from the data handler
                ' and bracketed.
                If Result Then Res = mGlob.OpenRecordsetEx(customListConnection, customListRecordset, ("Select * from [" & TableResName & "tbltCustomList") & "] where ReportID = " & NTFSAuditorCommon.mGlob.Quotes(nReportName))
            End If

            If Result Then
                If Res Then
                    Dim gvTempStr As String

                    Do While Not customListRecordset.EOF
                        gvTempStr = VB.LCase(customListRecordset("NodeText").value)
                        ' Rows with empty NodeText are skipped; the NodeTag value stored in Tag
                        ' marks a node as a custom entry, which cmdRemove and
                        ' UpdateReportsCriteria test for.
                        If Not DatabaseHelper.ISEmpty(customListRecordset("NodeText").value) Then
                            GrobjTreeNode = ParentNode.Nodes.Add(gvTempStr, (customListRecordset("NodeText").value))
                            GrobjTreeNode.Tag = customListRecordset("NodeTag").value
                        End If
                        customListRecordset.MoveNext()
                    Loop
                    ' The recordset is closed only when it opened (Res), and the connection only
                    ' when it opened (Result).
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(customListRecordset)
                    ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        DatabaseHelper.CloseRecordsetEx(customListRecordset)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(customListConnection)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    DatabaseHelper.CloseDBConnectionEx(customListConnection)
                End If
            End If
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Shows or hides the accounts area; shares lblCriteria2 with EnableDisable_Criteria_Settings.
    ''' </summary>
    Private Sub EnableDisable_Exclude_GrpTree(ByVal bIsEnable As Boolean)
        fraGroupsList.Visible = bIsEnable
        tvwAccounts.Visible = bIsEnable
        lblCriteria2.Visible = bIsEnable
    End Sub
    Private Sub EnableDisable_Criteria_Settings(ByVal bIsEnable As Boolean)
        fraCriteria2.Visible = bIsEnable
        tvwCriteria2.Visible = bIsEnable
        lblCriteria2.Visible = bIsEnable
    End Sub
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        ' The dialog receives the accounts tree itself, so nodes it adds appear here; clearing the
        ' My.Forms instance afterwards makes the next click open a fresh dialog.
        My.Forms.frmGroupInfo.gAcctNamesTree = tvwAccounts
        My.Forms.frmGroupInfo.ShowDialog()
        My.Forms.frmGroupInfo = Nothing
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Marks the settings as unchanged so the caller does not save them.
        gReportSettings.IsDirty = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Writes checked items back into gReportSettings as "|"-separated strings; for account reports
    ''' it also rebuilds CustomGroupsList from every tagged node, checked or not.
    ''' </summary>
    Private Sub UpdateReportsCriteria(ByRef nReportName As String)
        Dim EndPos As Short
        Dim IsAccounts As Boolean
        Dim DestTreeView As System.Windows.Forms.TreeView
        DestTreeView = Nothing
        Dim Criteria2Value As String = ""
        Dim CriteriaValue As String = ""

        Dim NodeTag As String = ""
        Dim Temp_ExcludeAccounts As String = ""
        Dim ReportNo As Short
        ReportNo = CShort(Replace(nReportName, "Report", ""))

        If ReportNo < 100 Then ' reports other than group reports
            DestTreeView = tvwCriteria2
        ElseIf (ReportNo > 100 And ReportNo < 300) Then
            DestTreeView = tvwAccounts
            IsAccounts = True
        End If

        '--- Get Selected Criteria1's Items from Temp tvwCriteria1 treeview
        For EndPos = 0 To CShort(tvwCriteria1.Nodes.Count - 1)
            If tvwCriteria1.Nodes.Item(EndPos).Checked = True Then
                CriteriaValue = CriteriaValue & tvwCriteria1.Nodes.Item(EndPos).Text & "|"
            End If
        Next EndPos

        ' Drops the trailing "|", e.g. "A|B|" becomes "A|B"; cmdOK calls this only after
        ' Verify_Criteria_Selection has found at least one checked node, so the string is not
        ' empty here.
        CriteriaValue = VB.Left(CriteriaValue, Len(CriteriaValue) - 1)
        gReportSettings.Criteria1 = CriteriaValue

        '--- Get Selected Criteria2's Items from Temp tvwCriteria2 treeview
        For EndPos = 0 To CShort(If(DestTreeView Is Nothing, 0, DestTreeView.Nodes.Count) - 1)
            NodeTag = CStr(DestTreeView.Nodes.Item(EndPos).Tag)

            If IsAccounts And NodeTag <> "" Then
                ' Each tagged node adds "text|tag,", and the final comma is trimmed below.
                Temp_ExcludeAccounts = Temp_ExcludeAccounts & DestTreeView.Nodes.Item(EndPos).Text & "|" & NodeTag & ","
            End If
            If DestTreeView.Nodes.Item(EndPos).Checked Then
                If IsAccounts Then
                    ' Untagged accounts are written as ".." plus the text, tagged ones as the tag
                    ' plus the text; GetReportsCriteria2Info strips two leading characters when
                    ' reading them back.
                    Criteria2Value = Criteria2Value & VB.IIf(NodeTag = "", ".." & DestTreeView.Nodes.Item(EndPos).Text, NodeTag & DestTreeView.Nodes.Item(EndPos).Text) & "|"
                Else
                    Criteria2Value = Criteria2Value & DestTreeView.Nodes.Item(EndPos).Text & "|"
                End If
            End If
        Next EndPos

        ' Both properties are assigned only when something was collected, so an empty result
        ' leaves the previous value in place.
        If Not DatabaseHelper.ISEmpty(Temp_ExcludeAccounts) Then
            Temp_ExcludeAccounts = VB.Left(Temp_ExcludeAccounts, Len(Temp_ExcludeAccounts) - 1)
            gReportSettings.CustomGroupsList = Temp_ExcludeAccounts
        End If
        If Not DatabaseHelper.ISEmpty(Criteria2Value) Then
            Criteria2Value = VB.Left(Criteria2Value, Len(Criteria2Value) - 1)
            gReportSettings.Criteria2 = Criteria2Value
        End If
    End Sub

    ''' <summary>
    ''' Settings change only when validation passes; on failure the form stays open for correction.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If Not Verify_Criteria_Selection(gReportSettings.ReportName) Then
            Exit Sub
        End If
        UpdateReportsCriteria(gReportSettings.ReportName)
        gReportSettings.IsDirty = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Requires at least one checked Criteria1 node and, when the Criteria2 or accounts tree is
    ''' visible, at least one checked node there, showing a message naming the failing label
    ''' otherwise.
    ''' </summary>
    Private Function Verify_Criteria_Selection(ByRef ReportName As String) As Boolean
        Dim i As Short
        Dim TempResult As Boolean
        Dim CheckedItems As Short
        Dim TreeView As System.Windows.Forms.TreeView
        Dim CheckedCriteria2Items As Short
        TreeView = Nothing
        CheckedItems = 0 : CheckedCriteria2Items = 0
        ' The loop stops at the first checked node, so the counts are only ever 0 or 1.
        For i = 0 To CShort(tvwCriteria1.Nodes.Count - 1)
            If tvwCriteria1.Nodes.Item(i).Checked Then
                CheckedItems = CheckedItems + 1
                Exit For
            End If
        Next i

        Dim nReportNo As Int16
        nReportNo = CShort(Replace(ReportName, "Report", ""))

        If nReportNo < 100 Then
            TreeView = tvwCriteria2
        ElseIf (nReportNo > 100 And nReportNo < 300) Then
            TreeView = tvwAccounts
        End If

        For i = 0 To CShort(If(TreeView Is Nothing, 0, TreeView.Nodes.Count) - 1)
            If TreeView.Nodes.Item(i).Checked Then
                CheckedCriteria2Items = CheckedCriteria2Items + 1
                Exit For
            End If
        Next i
        TempResult = CheckedItems > 0
        If Not TempResult Then 'No Criteria1 values are selected
            ' The label's last character is dropped before it is put into the message.
            MsgBox("The selected criteria is invalid for " & VB.Left(lblCriteria1.Text, VB.Len(lblCriteria1.Text) - 1), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
        Else
            If TempResult Then
                If Not TreeView Is Nothing Then
                    ' Visibility was set on load, so a report below 100 with no Criteria2 required
                    ' passes with only Criteria1 checked.
                    If TreeView.Visible Then
                        TempResult = CheckedItems > 0 And CheckedCriteria2Items > 0
                        If Not TempResult Then 'No criteria2 values are selected
                            MsgBox("The selected criteria is invalid for " & VB.Left(lblCriteria2.Text, VB.Len(lblCriteria2.Text) - 1), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
                        End If
                    End If
                End If
            End If
            ' On the Criteria1 failure path the function is never assigned and returns the default
            ' False.
            Verify_Criteria_Selection = TempResult
        End If
    End Function
    Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        If tvwAccounts.SelectedNode Is Nothing Then Exit Sub
        ' Only nodes with a tag (custom entries) can be removed.
        If tvwAccounts.SelectedNode.Tag = "" Then Exit Sub

        Dim CurKey As String = tvwAccounts.SelectedNode.Name
        Dim NextNodeKey As String
        ' Chooses the node to select afterwards: the next sibling, else the previous one, else
        ' none.
        If tvwAccounts.Nodes(CurKey).NextNode Is Nothing And tvwAccounts.Nodes(CurKey).PrevNode Is Nothing Then
            NextNodeKey = ""
        ElseIf tvwAccounts.Nodes(CurKey).NextNode Is Nothing Then
            NextNodeKey = tvwAccounts.Nodes(CurKey).PrevNode.Name
        Else
            NextNodeKey = tvwAccounts.Nodes(CurKey).NextNode.Name
        End If
        tvwAccounts.Nodes.RemoveByKey(CurKey)

        Dim RptName As String = gReportSettings.ReportName
        ' The persisted rows are matched by lowercased text against the key, which is the node's
        ' lowercased text, so both the custom-list entry and any saved Criteria2 choice for it are
        ' deleted.
        NTFSAuditorCommon.mGlob.Zap("tbltCustomList", StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), "ReportID = " & NTFSAuditorCommon.mGlob.Quotes(RptName) & " and lcase(NodeText) = " & NTFSAuditorCommon.mGlob.Quotes(CurKey))
        NTFSAuditorCommon.mGlob.Zap("tblCriteria2", StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), "ReportID = " & NTFSAuditorCommon.mGlob.Quotes(RptName) & " and lcase(Criteria2) = " & NTFSAuditorCommon.mGlob.Quotes(CurKey))

        ' An empty key finds no node, so the selection is cleared when the list became empty.
        tvwAccounts.SelectedNode = tvwAccounts.Nodes(NextNodeKey)

    End Sub

    Private Sub CriteriaSettingsForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The trees must be filled before GetReportsCriteria2Info can check nodes in them.
        GetReportsCriteria1(gReportSettings.ReportName)
        GetReportsCriteria2Info(gReportSettings.ReportName)
    End Sub

    ''' <summary>
    ''' Checks the nodes that match the report's saved criteria, read through
    ''' DatabaseHelper.GetCriteriaSettings.
    ''' </summary>
    Private Sub GetReportsCriteria2Info(ByRef nReportName As String)
        ' Errors are passed over, so a saved value with no matching node leaves nothing checked
        ' and loading continues to the cursor reset.
        On Error Resume Next
        Dim bIsCriteriaRequired As Boolean
        Dim ReportNo As Short
        Dim sCriteria2 As String
        Dim ParentTreeView As System.Windows.Forms.TreeView
        Dim RetVal As Object
        Dim Criteria2 As Object
        Dim reportManager As Object
        ParentTreeView = Nothing
        reportManager = Nothing : Criteria2 = Nothing : RetVal = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        reportManager = New NTFSAuditorManager.Reports
        reportManager.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & nReportName

        bIsCriteriaRequired = reportManager.IsCriteria2Required(nReportName)
        If bIsCriteriaRequired Then
            DatabaseHelper.GetCriteriaSettings(nReportName, RetVal, Criteria2, "")
        Else
            DatabaseHelper.GetCriteriaSettings(nReportName, RetVal, Nothing, "2")
        End If
        reportManager = Nothing

        '--- Load Report's Criteria1 Info into Temp tvwCriteries1,tvwCriteria2 treeviews
        For ReportNo = 0 To CShort(UBound(RetVal))
            ' Saved values are trimmed and lowercased to match the node keys.
            tvwCriteria1.Nodes.Item(LCase(Trim(RetVal(ReportNo)))).Checked = True
        Next ReportNo
        If bIsCriteriaRequired Then
            Dim IsCriteria2Accounts As Boolean = False
            Dim nReportNo As Int16
            nReportNo = CShort(Replace(nReportName, "Report", ""))
            If nReportNo < 100 Then
                ParentTreeView = tvwCriteria2
            ElseIf (nReportNo > 100 And nReportNo < 300) Then
                ParentTreeView = tvwAccounts
                IsCriteria2Accounts = True
            End If
            For ReportNo = 0 To CShort(UBound(Criteria2))
                If Not IsCriteria2Accounts Then
                    sCriteria2 = VB.LCase(Criteria2(ReportNo))
                Else
                    ' Account values carry a two-character prefix (".." or the tag as written by
                    ' UpdateReportsCriteria), which Mid removes before the key lookup.
                    sCriteria2 = VB.LCase(Mid(Criteria2(ReportNo), 3))
                End If
                ParentTreeView.Nodes.Item(sCriteria2).Checked = True
            Next ReportNo
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
End Class
End Namespace
