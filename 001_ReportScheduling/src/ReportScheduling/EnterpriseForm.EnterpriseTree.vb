Imports NTFSAuditorCommon

Namespace ReportScheduling
''' <summary>
''' The host tree of the report host dialog: check propagation on a click, domains added for
''' saved hosts, and the hosts saved for a report ticked again when the dialog opens.
''' </summary>
Partial Friend Class EnterpriseForm
    ''' <summary>
    ''' A click on a host node's check box (or a replayed one with no button): a domain with its
    ''' computers not yet listed ("torch" entry) gets them first when it is checked; its children
    ''' then follow its check state, and a computer's parent is checked when all its computers are.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim objNode As TreeNode = eventArgs.Node
        If objNode Is Nothing OrElse DatabaseHelper.Processing Then Exit Sub
        ' A click on a node's +/- or text leaves its check box as it is: nothing follows from it.
        If eventArgs.Button <> MouseButtons.None AndAlso {TreeViewHitTestLocations.PlusMinus, TreeViewHitTestLocations.Label}.Contains(tvwEnterprise.HitTest(eventArgs.Location).Location) Then Exit Sub
        If objNode.GetNodeCount(False) > 0 Then
            If objNode.Checked AndAlso objNode.FirstNode.ImageKey = "torch" Then
                DatabaseHelper.FillTreeWithComputersForEnterPrise(Me.tvwEnterprise, objNode, False, "greencomputer", "", True)
            End If
            DatabaseHelper.SetChildNodes(objNode, objNode.Checked)
        End If
        If objNode.Parent IsNot Nothing Then
            DatabaseHelper.SetParentNodeCheckBox(objNode)
        End If
    End Sub

    ''' <summary>
    ''' A domain expanded with its computers not yet listed ("torch" entry) gets them, in its check
    ''' state.
    ''' </summary>
    Private Sub tvwEnterprise_AfterExpand(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim objNode As TreeNode = eventArgs.Node
        If DatabaseHelper.Processing OrElse objNode.FirstNode Is Nothing OrElse objNode.FirstNode.ImageKey <> "torch" Then Exit Sub
        DatabaseHelper.FillTreeWithComputersForEnterPrise(Me.tvwEnterprise, objNode, False, "greencomputer", "", True)
        DatabaseHelper.SetChildNodes(objNode, objNode.Checked)
    End Sub

    ''' <summary>
    ''' Adds a domain node (key and text = the domain, under the tree's root when there is one)
    ''' with the "Searching computers..." entry that lists its computers when it is checked, unless
    ''' the tree holds it already. blnChecked ticks it.
    ''' </summary>
    Private Sub AddNodeEnterprise(ByVal strDomainName As String, ByVal blnChecked As Boolean)
        If DatabaseHelper.ISEmpty(strDomainName) Then Exit Sub
        If tvwEnterprise.Nodes.Find(strDomainName, True).Length > 0 Then Exit Sub
        Dim objNodes As TreeNodeCollection = tvwEnterprise.Nodes
        If tvwEnterprise.Nodes.Count > 0 AndAlso tvwEnterprise.Nodes(0).ImageKey = "net" Then objNodes = tvwEnterprise.Nodes(0).Nodes
        Dim objDomain As TreeNode = objNodes.Add(strDomainName, strDomainName, "computers", "computers")
        objDomain.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
        objDomain.Checked = blnChecked
    End Sub

    ''' <summary>Domains saved for a domain report (tblSchedules [Src Name] by [STab]) ticked again.</summary>
    Private Sub LoadSelectedDomainServerDescription(ByRef objTree As TreeView, ByVal strReportName As String, ByVal blnStandardReport As Boolean)
        CheckSavedHosts(objTree, strReportName)
    End Sub

    ''' <summary>Servers saved for a server report (tblSchedules [Src Name] by [STab]) ticked again.</summary>
    Private Sub LoadSelectedServers(ByRef objTree As TreeView, ByVal strReportName As String, ByVal blnStandardReport As Boolean)
        CheckSavedHosts(objTree, strReportName)
    End Sub

    ''' <summary>
    ''' Ticks every node whose text (a domain) or key (a server) is a host saved for the report in
    ''' the schedule being edited (TempScheduleInfo tblSchedules, as SaveHostSchedules writes it) and
    ''' replays its click.
    ''' </summary>
    Private Sub CheckSavedHosts(ByRef objTree As TreeView, ByVal strReportName As String)
        Try
            Dim strDb As String, strPrefix As String = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strDb = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strDb = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strPrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If
            For Each strHost As String In DatabaseHelper.ReadReportColumn(strDb, "Select [Src Name] from [" & strPrefix & "tblSchedules] where [STab] = ?", "Src Name", strReportName)
                Dim objNode As TreeNode = FindNodeByText(objTree.Nodes, strHost)
                If InStr(strHost, "\") > 1 Then
                    ' A server is saved under its node key "D<domain>\<computer>": its domain's
                    ' computers are listed first.
                    Dim objDomain As TreeNode = FindNodeByText(objTree.Nodes, Mid(strHost, 2, InStr(strHost, "\") - 2))
                    If objDomain IsNot Nothing Then tvwEnterprise_AfterExpand(objTree, New TreeViewEventArgs(objDomain))
                    objNode = objTree.Nodes.Find(strHost, True).FirstOrDefault()
                End If
                If objNode IsNot Nothing AndAlso Not objNode.Checked Then
                    objNode.Checked = True
                    tvwEnterprise_NodeMouseClick(objTree, New TreeNodeMouseClickEventArgs(objNode, MouseButtons.None, 0, 0, 0))
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "CheckSavedHosts")
        End Try
    End Sub

    Private Function FindNodeByText(ByVal objNodes As TreeNodeCollection, ByVal strText As String) As TreeNode
        For Each objNode As TreeNode In objNodes
            If String.Equals(objNode.Text, strText, StringComparison.OrdinalIgnoreCase) Then Return objNode
            Dim objFound As TreeNode = FindNodeByText(objNode.Nodes, strText)
            If objFound IsNot Nothing Then Return objFound
        Next
        Return Nothing
    End Function
End Class
End Namespace
