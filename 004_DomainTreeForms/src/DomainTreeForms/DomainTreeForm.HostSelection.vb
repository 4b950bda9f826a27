' Saves and restores which hosts are picked in the enterprise tree for reports and search tasks,
' and reads that selection back out of a tree. SaveObjectEnumHosts writes a host list to
' tblHostsListForObjectEnum in either the Access (MDB) or the SQL back end. RestoreHostCheckStates
' reads the rows for one search task back from that table and re-checks the matching nodes of
' tvwEnterprise. ApplyScanProfileToSelectedReportsSQL writes one tblSchedules row per report node
' in the SQL TempScheduleInfo store. The toolbar handlers refill tvwEnterprise and set cmdOK's
' default state from gobjReportInfo.AllowDomainSelection, while the collector methods walk a tree
' and gather checked server nodes into a shared dictionary.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mVariables
Imports NTFSAuditorCommon.mGlob

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the stored host list for one report (or search task) and object type; hostName
    ''' carries the object type, which is written to [Enum Object Type], and each HostList entry
    ''' becomes one row.
    ''' </summary>
    Private Sub SaveObjectEnumHosts(ByRef hostName As String, ByRef HostList As List(Of String), ByVal ReportName As String)
        Dim objRS As Object = Nothing
        Dim objCN As Object = Nothing
        Dim tempHostList As String
        Dim TempReportName As String
        Dim strHostName As String
        Dim RecordSetOpened As Boolean = False
        Dim retVal As Boolean = False
        ' Stays empty on the MDB path, so the table name is plain [tblHostsListForObjectEnum]; on
        ' SQL it becomes the prefix that GetTableResName returns for the chosen store.
        Dim TempTableName As String = String.Empty
        ' A search report saves to the "Power Search" store and any other report saves to
        ' "Reports"; if BackEndDatabase is neither MDB nor SQL, retVal stays False and nothing is
        ' written.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            objCN = CreateObject("ADODB.Connection")
            If Not gobjReportInfo.IsSearchReport Then
                retVal = mGlob.OpenConnection(objCN, _dataHandler.DbName("Reports"))
            Else
                retVal = mGlob.OpenConnection(objCN, _dataHandler.DbName("Power Search"))
            End If
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            If Not gobjReportInfo.IsSearchReport Then
                retVal = mGlob.OpenDBConnectionEx(objCN, _dataHandler.SingleSQLDbName("Reports"))
                TempTableName = _dataHandler.GetTableResName("Reports")
            Else
                retVal = mGlob.OpenDBConnectionEx(objCN, _dataHandler.SingleSQLDbName("Power Search"))
                TempTableName = _dataHandler.GetTableResName("Power Search")
            End If
        End If

        If (retVal) Then
            TempReportName = ReportName
            If Not gobjReportInfo.IsSearchReport Then
                ' Removes earlier rows for this report, or this search task, and object type
                ' before inserting, so saving twice does not duplicate hosts.
                objCN.Execute("Delete from [" & TempTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(TempReportName) & _
                        " and [Enum Object Type] = " & Quotes(hostName), , adExecuteNoRecords)
            Else
                objCN.Execute("Delete from [" & TempTableName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(gobjReportInfo.TempReportName) & _
                       " and [Enum Object Type] = " & Quotes(hostName), , adExecuteNoRecords)
            End If

            If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then

                objRS = CreateObject("ADODB.Recordset")
                ' The "where 1=2" filter opens an empty recordset that still carries the table's
                ' columns, so AddNew can insert rows without reading any existing data.
                RecordSetOpened = mGlob.OpenRecordSet(objRS, "Select * from tblHostsListForObjectEnum where 1=2", objCN, _
                            CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)

            ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then

                RecordSetOpened = mGlob.OpenRecordsetEx(objCN, objRS, "Select * from [" & TempTableName & "tblHostsListForObjectEnum] where 1=2")

            End If

            ' If the recordset did not open, the old rows are already deleted and no new ones are
            ' added, but the connection is still closed below.
            If RecordSetOpened Then
                Dim tempHostName As String
                For Each strHostName In HostList
                    tempHostName = Nothing
                    tempHostList = strHostName
                    ' Takes the text after the first backslash, so "DOM\PC1" gives InStr = 4 and
                    ' Mid from position 5, which is "PC1"; with no backslash InStr is 0 and the
                    ' whole string is kept.
                    tempHostName = Mid(tempHostList, InStr(tempHostList, "\") + 1)

                    objRS.AddNew()

                    ' Only search reports fill TaskName, which is the column the search-side
                    ' delete above and RestoreHostCheckStates filter on.
                    If (gobjReportInfo.IsSearchReport) Then
                        objRS("TaskName") = gobjReportInfo.TempReportName
                    End If

                    ' The full entry, including any domain part before the backslash, is stored as
                    ' Host Name.
                    objRS("Host Name") = tempHostList
                    objRS("Report Name") = TempReportName
                    objRS("Enum Object Type") = hostName

                    objRS.Update()

                Next
                ' The recordset is closed with the helper that matches the back end that opened
                ' it; the same pairing is applied to the connection below.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRS, True)
                Else
                    mGlob.CloseRecordsetEx(objRS)
                End If


            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objCN)
            Else
                mGlob.CloseDBConnectionEx(objCN)
            End If

        End If

    End Sub

    ''' <summary>
    ''' For each node of hostcollection, this deletes any tblSchedules row whose STab is the node
    ''' name, applies the host input option through SetReportHostInputOption and then inserts one
    ''' fresh row, so each node ends up with exactly one schedule row.
    ''' </summary>
    Private Sub ApplyScanProfileToSelectedReportsSQL(ByRef hostcollection As Object, ByRef hostlistoption As ReportHostInputOptionEnum, ByRef ComputerDomain As String, ByRef optProfileType As ScanProfileTypeEnum)
        On Error GoTo Err_

        ' Used as the loop index; being a Short, a node count above 32767 raises an overflow that
        ' is handled by Err_.
        Dim retval As Short
        Dim objCN As Object = Nothing
        Dim objRS As Object = Nothing
        Dim strNodeName As String
        Dim strRLevel As String = String.Empty
        Dim TempTableName As String = String.Empty

        If mGlob.OpenDBConnectionEx(objCN, _dataHandler.SingleSQLDbName("TempScheduleInfo")) Then
            TempTableName = _dataHandler.GetTableResName("TempScheduleInfo")

            For retval = 0 To hostcollection.Nodes.Count - 1
                strNodeName = hostcollection.Nodes(retval).Name

                objCN.Execute("Delete from [" & TempTableName & "tblSchedules] where [STab] = " & Quotes(strNodeName), , adExecuteNoRecords)

                SetReportHostInputOption(strNodeName, Nothing, True, hostlistoption, ComputerDomain, optProfileType)

                ' The empty "WHERE 1=2" recordset is reopened for every node because it is closed
                ' after each insert.
                If (mGlob.OpenRecordsetEx(objCN, objRS, "SELECT * FROM [" & TempTableName & "tblSchedules] WHERE 1=2")) Then

                    objRS.AddNew()
                    objRS("Src Name") = ComputerDomain

                    ' RLevel is the text before the first hyphen: "A-B" gives InStr = 2 and Mid(s,
                    ' 1, 1) = "A"; a name without a hyphen is used whole.
                    If strNodeName.Contains("-") Then
                        strRLevel = Mid(strNodeName, 1, InStr(strNodeName, "-") - 1)
                    Else
                        strRLevel = strNodeName
                    End If

                    objRS("RLevel") = strRLevel
                    objRS("STab") = strNodeName
                    objRS("Host Input Option") = hostlistoption
                    objRS.Update()
                    objRS.Close()

                End If
            Next
        End If

        GoTo CleanUp
' Any error is logged and control then resumes at CleanUp, so the release calls run on both the
' success and the failure path.
Err_:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReportsSQL")
        Resume CleanUp
CleanUp:
        mGlob.CloseDBConnectionEx(objRS)
        mGlob.CloseDBConnectionEx(objCN)
    End Sub
    ''' <summary>
    ''' Re-checks the tree nodes for the hosts stored under search task strName, driving each one
    ''' through ToggleNodeCheck as if it had been clicked.
    ''' </summary>
    Private Sub RestoreHostCheckStates(ByRef lvwComp As Object, ByRef strName As String)
        ' With Resume Next, a failing statement, such as a host whose node cannot be found, is
        ' skipped and the loop carries on with the following statements.
        On Error Resume Next

        Dim rs As Object = Nothing
        Dim blnrsopened As Boolean = False
        Dim cncm As Object = Nothing
        Dim blnAdoConnOpened As Boolean = False
        Dim lstItem As System.Windows.Forms.TreeNode = Nothing
        Dim strUseTable As String = String.Empty

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Freezes redrawing of the form while many nodes change; the matching LockWindowUpdate(0)
        ' at the end must stay reachable or the window stays frozen.
        LockWindowUpdate(Me.Handle.ToInt32)
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            cncm = CreateObject("ADODB.Connection")
            blnAdoConnOpened = mGlob.OpenConnection(cncm, _dataHandler.DbName("Power Search"))
        Else
            blnAdoConnOpened = mGlob.OpenDBConnectionEx(cncm, _dataHandler.SingleSQLDbName("Power Search"))
            strUseTable = _dataHandler.GetTableResName("Power Search")
        End If

        If blnAdoConnOpened Then

            Dim StrSql As String = "Select * from [" & strUseTable & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strName)

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                rs = CreateObject("ADODB.Recordset")
                blnrsopened = mGlob.OpenRecordSet(rs, StrSql, cncm, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
            Else
                blnrsopened = mGlob.OpenRecordsetEx(cncm, rs, StrSql)
            End If

            If (blnrsopened) Then
                ' _ignoreNodeClick is cleared before the simulated clicks below are sent to
                ' ToggleNodeCheck.
                _ignoreNodeClick = False
                If rs.EOF = False Then

                    Dim tempNode As String = String.Empty
                    While rs.EOF = False
                        tempNode = String.Empty
                        tempNode = rs("Host Name").value.ToString()

                        If Not IsDBNull(rs("Host Name").value) And Not String.IsNullOrEmpty(tempNode) Then

                            ' lstItem is Nothing only on the first usable row; on later rows the
                            ' node handled last has its image keys reset to "unchecked" before the
                            ' next one is processed.
                            If (lstItem IsNot Nothing) Then
                                lstItem.ImageKey = "unchecked"
                                lstItem.SelectedImageKey = "unchecked"
                            Else
                                Dim strComputer As String = rs("Host Name").value
                                ' Skips the first character and takes the text up to the
                                ' backslash: "XDOM\PC1" has its backslash at 5, so Mid(s, 2, 3)
                                ' gives "DOM", which is then passed to SelectDomainNode.
                                Dim tempDomain As String = Mid(strComputer, 2, InStr(rs("Host Name").value, "\") - 2)
                                SelectDomainNode(tempDomain, False)
                            End If
                            ' Find searches every level of tvwEnterprise for a node keyed by the
                            ' trimmed host name, and the first match is used.
                            lstItem = tvwEnterprise.Nodes.Find(Trim(rs("Host Name").value), True)(0)

                            ' Flips the node's Checked state before the simulated click is passed
                            ' to ToggleNodeCheck.
                            lstItem.Checked = IIf(tvwEnterprise.Nodes.Find(Trim(rs("Host Name").value), True)(0).Checked = True, False, True)
                            Call ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(rs("Host Name").value), True)(0), Nothing, Nothing, Nothing, Nothing))


                        End If
                        rs.MoveNext()
                    End While
                End If


                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rs, True)
                Else
                    mGlob.CloseRecordsetEx(rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(cncm)
            Else
                mGlob.CloseDBConnectionEx(cncm)
            End If

        End If

        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    Private Sub HandleNoOpEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub
    ''' <summary>
    ''' The KeyDown and MouseDown handlers are wired to the form through Handles but have empty
    ''' bodies.
    ''' </summary>
    Private Sub HandleKeyDownNoOp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    End Sub

    ''' <summary>
    ''' Rebuilds tvwEnterprise with the scan-profile computers and then the domains; when domain
    ''' selection is allowed, nodes start with the "unchecked" image and cmdOK is set as default,
    ''' otherwise they use "computers".
    ''' </summary>
    Private Sub OnRefreshScanProfileComputers(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Dim ComputerDomain As String = ""
        Dim blnselectD As Boolean = False
        ' Fills ComputerDomain and blnselectD, which this handler then does not read.
        ADConnectionManager.GetBindingOptions(ComputerDomain, blnselectD, Nothing)
        If (gobjReportInfo.AllowDomainSelection) Then
            FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True)
            FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            SetDefault(cmdOK, True)
        Else
            FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True)
            FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            SetDefault(cmdOK, False)
        End If

    End Sub
    Private Sub OnPlaceholderLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim tempHostList As String = String.Empty
    End Sub
    Private Sub HandleMouseDownNoOp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
    End Sub
    ''' <summary>
    ''' Refills the tree only when EnumerateDomainsInForest reports success; any exception is logged
    ''' through the VB Err object, which the Catch block populates.
    ''' </summary>
    Private Sub OnAddForestClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If ADConnectionManager.EnumerateDomainsInForest() Then
                If (gobjReportInfo.AllowDomainSelection) Then
                    FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    SetDefault(cmdOK, True)
                Else
                    FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                    SetDefault(cmdOK, False)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "tsbmnuAddForest_Click")
        End Try
    End Sub
    Private Sub OnIdleNoOp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub
    Private Sub OnRefreshDomains(ByVal sender As Object, ByVal e As EventArgs)
        If (gobjReportInfo.AllowDomainSelection) Then
            FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            SetDefault(cmdOK, True)
        Else
            FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            SetDefault(cmdOK, False)
        End If
    End Sub
    ''' <summary>
    ''' Walks two tree levels: the parent nodes (domains) and, under each, their child nodes
    ''' (hosts). Checked state comes from Checked when the tree shows checkboxes, otherwise from an
    ''' ImageKey of "checked".
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnHasRootNode As Boolean) As Boolean

        On Error GoTo Err_
        Dim blnChecked As Boolean = False
        Dim retval As Boolean = False
        Dim lstItem As System.Windows.Forms.TreeNode = Nothing
        Dim lstItem2 As System.Windows.Forms.TreeNode
        Dim derivedDomains As New Dictionary(Of String, String)
        Dim tempHost As String = String.Empty
        Dim tempDomain As String = String.Empty

        If Not objTreeview Is Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                ' Added to enumerate the hosts based on the
                ' root node existence.
                If blnHasRootNode Then
                    ' With a root node, the walk starts at the first child of the second top-level
                    ' node; if there is no second top-level node, this raises an error, the error
                    ' is logged and the function returns its default, False.
                    lstItem = objTreeview.Nodes.Item(1).FirstNode
                Else
                    lstItem = objTreeview.Nodes.Item(0)
                End If
                If Not lstItem Is Nothing Then
                    While Not lstItem Is Nothing
                        lstItem2 = lstItem.FirstNode
                        ' A child list whose first node has the "torch" image key is not scanned
                        ' for hosts.
                        If Not lstItem2 Is Nothing AndAlso lstItem2.ImageKey <> "torch" Then

                            While Not lstItem2 Is Nothing
                                blnChecked = False
                                If objTreeview.CheckBoxes Then
                                    blnChecked = lstItem2.Checked
                                Else
                                    blnChecked = IIf(lstItem2.ImageKey = "checked", True, False)
                                End If

                                If blnChecked Then
                                    If Not lstItem2.Parent Is Nothing Then
                                        tempDomain = lstItem2.Parent.Text
                                        tempHost = lstItem2.Text
                                    End If

                                End If
                                lstItem2 = lstItem2.NextNode
                            End While
                        End If
                        blnChecked = False
                        If objTreeview.CheckBoxes Then
                            blnChecked = lstItem.Checked
                        Else
                            blnChecked = IIf(lstItem.ImageKey = "checked", True, False)
                        End If

                        If blnChecked Then
                            tempDomain = lstItem.Text
                        End If
                        lstItem = lstItem.NextNode
                    End While

                    ' Return value should be true 
                    ' when no host is selected.
                    If Not retval Then
                        EnumerateAndValidateHostSelection = True
                    Else
                        EnumerateAndValidateHostSelection = False
                    End If

                End If
            End If
        End If


        ' retval is never set during the walk, so a walk that completes returns True.
        If Not retval Then
            EnumerateAndValidateHostSelection = True
        Else
            EnumerateAndValidateHostSelection = False
        End If

        Exit Function
Err_:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")
    End Function

    ''' <summary>
    ''' Adds each checked top-level node through AddSelecetedPermisisonstoDictionary, then passes
    ''' every top-level node, checked or not, to SearchSubNodes together with the same
    ''' SelectedComputers dictionary.
    ''' </summary>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As System.Windows.Forms.TreeView, ByRef SelectedComputers As Dictionary(Of String, String))

        Try

            For Each eachTreeNode As TreeNode In tvwItems.Nodes()
                Dim bChecked As Boolean = eachTreeNode.Checked
                If bChecked Then
                    AddSelecetedPermisisonstoDictionary(eachTreeNode, SelectedComputers)
                End If

                ' This function is to perform calcualtions for the checked nodes
                ' and its subnodes recursively.
                SearchSubNodes(eachTreeNode, SelectedComputers)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "CollectSelectedEvalServers")
        End Try
    End Sub
    ' Sub to PRODUCE DICTIONARY Collection for traversing
    ' through the different events in the treeview.
    ' the permissions are added for the selected items recurrivisely in Sub SearchSubNodes.
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As System.Windows.Forms.TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim HostName As String = String.Empty
        Dim NodeType As String = String.Empty

        Dim NodeDomainServer As String = String.Empty

        Try

            ' Tag is an Object; a node without a tag gives Nothing here, which never equals
            ' "server", so that node is skipped.
            NodeType = CurrentNode.Tag
            ' Case 3: If we are reporting on Hosts of the enterprise, 
            'we add only the computers that are not yet in the dictionary.

            If (String.Equals("server", NodeType, StringComparison.InvariantCultureIgnoreCase)) Then

                HostName = CurrentNode.Text
                ' A top-level server node has no parent and is stored with an empty domain value.
                If (Not CurrentNode.Parent Is Nothing) Then
                    NodeDomainServer = CurrentNode.Parent.Text
                End If

                ' Keys are host names, so a host seen twice keeps the parent text from the first
                ' node that added it.
                If (False = SelectedComputers.ContainsKey(HostName)) Then
                    SelectedComputers.Add(HostName, NodeDomainServer)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub

End Class
End Namespace
