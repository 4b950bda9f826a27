' Fills the wizard's accounts tree from a report's criteria headers and its saved custom-list
' rows. It records which built-in report is selected and works out how many wizard steps that
' report takes. It checks whether any usable node in a tree is ticked and opens the scan-profile
' dialog to edit or create a profile. LoadAccountNodes reads _reportSelection.ReportKey, which
' OnReportSelected sets from the chosen report node. AnyNodeChecked and ScanNodeChecked walk a
' tree together, depth-first. Both profile handlers log exceptions instead of raising them.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.Win32
Imports System.Windows.Forms
Namespace NTFSAUDITOR
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds tvwAccounts in two passes: first one node per criteria header, with an empty Tag,
    ''' then one node per saved custom-list row, with NodeTag as its Tag. Node keys are the
    ''' lowercased text. The first node is then checked by default, so at least one node must have
    ''' been added.
    ''' </summary>
    Private Sub LoadAccountNodes()
        Dim i As Short
        Dim ObjRep As Object
        Dim strHeaders() As String
        Dim oConn As Object
        Dim oRecordset As Object
        Dim node As TreeNode
        oConn = Nothing
        oRecordset = Nothing
        tvwAccounts.Nodes.Clear()

        ObjRep = New NTFSAuditorManager.Reports
        ObjRep.GObj_DataHandler = ReportScheduling.StartupHelpers.GObj_DataHandler
        ' For key "Report105" the shared data handler's tab becomes "Reports-Report105". It is set
        ' before the criteria headers are fetched.
        ReportScheduling.StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports" & "-" & _reportSelection.ReportKey
        strHeaders = VB6.CopyArray(ObjRep.GetCriteria2)
        For i = 0 To UBound(strHeaders)
            node = tvwAccounts.Nodes.Add(VB.LCase(strHeaders(i)), strHeaders(i))
            node.Tag = ""
        Next i
        strHeaders = Nothing
        oConn = CreateObject("ADODB.Connection")
        oRecordset = CreateObject("ADODB.Recordset")
        NTFSAuditorCommon.mGlob.OpenConnection(oConn, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Schedule"))
        ' The client-side cursor is set before the recordset is opened, because it applies only at
        ' open time.
        oRecordset.CursorLocation = NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient

        ' Loads only this report's rows whose TaskName is null. The report key is wrapped by
        ' Quotes before it is placed in the SQL text.
        NTFSAuditorCommon.mGlob.OpenRecordSet(oRecordset, "Select * from tbltCustomList where [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(_reportSelection.ReportKey) & " and  [TaskName] is null", oConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
        Do While Not oRecordset.EOF
            node = tvwAccounts.Nodes.Add(VB.LCase(oRecordset("NodeText").value), oRecordset("NodeText").Value)
            node.Tag = oRecordset("NodeTag").Value
            oRecordset.MoveNext()
        Loop

        NTFSAuditorCommon.mGlob.CloseRecordset(oRecordset, True)
        NTFSAuditorCommon.mGlob.CloseConnection(oConn)
        ' The recordset and connection are already closed here, so the default check touches only
        ' the tree.
        tvwAccounts.Nodes.Item(0).Checked = True
        ObjRep = Nothing


    End Sub
    ''' <summary>
    ''' Copies the selected node's name and text into _reportSelection. _isInitialized is True only
    ''' when the key differs from the previously selected one, so selecting the same report again
    ''' sets it to False. The step count comes from the digits in the key.
    ''' </summary>
    Private Sub OnReportSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwBuiltinReports.AfterSelect
        _reportSelection.ReportName = eventArgs.Node.Text
        _reportSelection.ReportKey = eventArgs.Node.Name

        If _previousReportKey <> tvwBuiltinReports.SelectedNode.Name Then
            _isInitialized = True
            _previousReportKey = tvwBuiltinReports.SelectedNode.Name
        Else
            _isInitialized = False
        End If
        Dim intVal As Integer
        If _reportSelection.ReportKey <> "" Then
            ' "Report105" becomes "105", and implicit conversion turns it into 105. An empty key
            ' leaves intVal at 0, which gives 3 steps.
            intVal = Replace(_reportSelection.ReportKey, "Report", "")
        End If

        ' Worked values: 50 gives 3 steps, 150 gives 4, 210 and 220 give 3, 250 gives 5. Exactly
        ' 100, exactly 200, and 300 or more fall to the Else branch and give 2.
        If intVal < 100 Then
            _totalSteps = 3
        ElseIf intVal > 100 And intVal < 200 Then
            _totalSteps = 4
        ElseIf intVal > 200 And intVal < 300 Then
            If intVal > 220 Then
                _totalSteps = 5
            Else
                _totalSteps = 3
            End If
        Else
            _totalSteps = 2
        End If
        lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
        UpdateStepDescription()
        ' Only nodes whose image key is "Report" enable cmdCancel and show their Tag as the
        ' description. Category nodes disable it and prompt for a child report instead.
        If eventArgs.Node.ImageKey = "Report" Then
            lblDescription.Text = VB.Space(13) & eventArgs.Node.Tag
            Me.Text = "Built-in Reports - " & eventArgs.Node.Text
            cmdCancel.Enabled = True
            _reportSelection.ReportName = eventArgs.Node.Text
            _reportSelection.ReportKey = eventArgs.Node.Name
        Else : lblDescription.Text = VB.Space(13) & eventArgs.Node.Text & VB.vbCrLf & "        ......Select any of the child reports to proceed"
            cmdCancel.Enabled = False
            Me.Text = "Built-in Reports"
        End If


    End Sub
    ''' <summary>
    ''' Uppercases the typed character by converting it to a code and back. A resulting code of 0
    ''' marks the key as handled, so it is suppressed.
    ''' </summary>
    Private Sub ConvertKeyToUpper(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = Asc(UCase(Chr(KeyAscii)))
        eventArgs.KeyChar = Chr(KeyAscii)


        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as any node, at any depth under argobjnodes.Nodes, is checked and is
    ''' not shown with the "domainerror" or "computererror" image. An unchecked or error top-level
    ''' node is searched through ScanNodeChecked.
    ''' </summary>
    Private Function AnyNodeChecked(ByRef argobjnodes As Object) As Boolean
        Dim blnRet As Boolean
        Dim objnode As TreeNode
        blnRet = False
        For Each objnode In argobjnodes.nodes
            If objnode.Checked = True AndAlso (objnode.ImageKey = "domainerror" Or objnode.ImageKey = "computererror") = False Then
                blnRet = True
                Exit For
            Else
                ScanNodeChecked(objnode, blnRet)
                If blnRet Then
                    Exit For
                End If
            End If
        Next
        AnyNodeChecked = blnRet
    End Function
    ''' <summary>
    ''' Searches recursively. A checked node without an error image sets the flag, and its children
    ''' are not visited. Other nodes are searched through their children. The ByRef flag is only
    ''' ever set to True, so the caller must pass False.
    ''' </summary>
    Private Sub ScanNodeChecked(ByVal ObjNode As TreeNode, ByRef blnHasNode As Boolean)
        Dim objchild As TreeNode

        If ObjNode.Checked = True AndAlso (ObjNode.ImageKey = "domainerror" Or ObjNode.ImageKey = "computererror") = False Then
            blnHasNode = True
        Else
            For Each objchild In ObjNode.Nodes
                ScanNodeChecked(objchild, blnHasNode)
                If blnHasNode Then
                    Exit For
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Enables cmdCancel only when optDomServers2 is selected and the chosen entry is neither the
    ''' placeholder nor empty. In any other case the button's state is left unchanged.
    ''' </summary>
    Private Sub UpdateCancelEnabled(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ProfileCombo.SelectedIndexChanged
        If optDomServers2.Checked = True Then
            If ProfileCombo.Items.Count > 0 Then

                If ProfileCombo.SelectedItem.ToString <> "--Select a Profile--" And ProfileCombo.SelectedItem.ToString <> "" Then
                    cmdCancel.Enabled = True
                Else
                    cmdCancel.Enabled = False
                End If

            End If
        End If

    End Sub
    Private Sub EditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles editprofile.Click
        Dim strScanProfile As String = String.Empty
        Dim strNewScanProfile As String = String.Empty

        Try
            If ProfileCombo.Items.Count > 0 Then

                If ProfileCombo.SelectedIndex >= 0 Then
                    ' An ItemData of -1 marks an entry that is not an existing profile, so the
                    ' edit dialog opens only for the other entries.
                    If VB6.GetItemData(ProfileCombo, ProfileCombo.SelectedIndex) <> -1 Then
                        strScanProfile = VB6.GetItemString(ProfileCombo, ProfileCombo.SelectedIndex)
                        'only existing profile can be edited
                        DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(ProfileCombo, strScanProfile, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, strNewScanProfile, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                    End If
                End If
            End If
        Catch myerror As Exception
            ' Failures are logged with the Err number and description and are not rethrown.
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "Editprofile_Click")
        End Try
    End Sub
    Private Sub NewProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles newprofile.Click
        Dim strScanProfile As String
        Dim strNewScanProfile As String
        strScanProfile = String.Empty
        strNewScanProfile = String.Empty
        Try
            If ProfileCombo.Items.Count > 0 Then

                If ProfileCombo.SelectedIndex >= 0 Then
                    ' The currently selected entry is passed as the starting profile. Unlike
                    ' editing, there is no ItemData check here, so any selected entry opens the
                    ' create dialog.
                    strScanProfile = VB6.GetItemString(ProfileCombo, ProfileCombo.SelectedIndex)
                    DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(ProfileCombo, strScanProfile, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, strNewScanProfile, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                End If
            End If

        Catch myerror As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "Newprofile_Click_1")
        End Try
    End Sub

End Class
End Namespace
