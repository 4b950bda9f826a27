' Drives the tvwEnterprise tree of domains, hosts and shares. It restores a task's saved host
' picks from the database, refills the tree with domains or scan-profile computers, checks
' selected hosts against evaluation lists, and enumerates and shows shared folders for a named
' server. Each database step branches on ADConnectionManager.BackEndDatabase: the MDB backend uses
' the ADO helpers with an unprefixed table, and any other backend uses the Ex helpers with a
' resource table prefix. The tree, gobjReportInfo, GObj_DataHandler and colSharedFoldersInfo are
' shared state that these methods read and change. For a server, ProcessManualUserServerInput asks
' HasMissingShareRecords whether status rows are missing, runs CollectFolderSelections only then
' or on refresh, then loads the shares into the tree and updates the OK button.
Imports NTFSAuditorCommon
Imports Microsoft.VisualBasic.Compatibility.VB6.Support

Namespace ReportScheduling
Partial Friend Class DomainTreeForm
    Inherits System.Windows.Forms.Form


#Region "Functions"
    ''' <summary>
    ''' Reads every tblHostsListForObjectEnum row for taskName and replays each host on the tree.
    ''' For each non-empty Host Name it selects the domain node, flips the host node's check box and
    ''' passes a synthetic click to HandleNodeMouseClick, so the follow-up node updates run as they
    ''' would for a user click.
    ''' </summary>
    Private Sub LoadHostNodes(ByRef state As Object, ByRef taskName As String)
        ' With Resume Next a failing statement is skipped and the next one runs. A row whose host
        ' has no tree node, or a failed open, therefore does not stop the method, and the window
        ' lock and cursor are still restored at the end.
        On Error Resume Next
        Dim isConnected As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim HasData As Boolean
        Dim currentNode As TreeNode = Nothing
        isConnected = False
        HasData = False
        Dim Sql As String
        Dim Tabname As String = String.Empty
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' LockWindowUpdate with the form handle stops the window from repainting while many nodes
        ' change. The call with 0 near the end releases it, so the two calls must stay paired on
        ' every path.
        Call LockWindowUpdate(Me.Handle.ToInt32)
        ' Backend MDB uses the ADO file database with no table prefix (Tabname stays empty).
        ' Any other value uses the SQL database and a per-resource table prefix.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            isConnected = OpenConnection(connection, GObj_DataHandler.DbName("Power Search"))
        Else
            isConnected = OpenDBConnectionEx(connection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            Tabname = GObj_DataHandler.GetTableResName("Power Search")
        End If
        ' isConnected starts False, so a failed or skipped open leads straight to the cleanup at
        ' the end without querying or closing anything.
        If isConnected Then
            ' Tabname is empty for MDB, giving [tblHostsListForObjectEnum]; for SQL the resource
            ' prefix goes in front inside the same brackets. The task name passes through Quotes
            ' before it is joined into the filter.
            Sql = "Select * from [" & Tabname & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(taskName)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                recordset = CreateObject("ADODB.Recordset")
                HasData = OpenRecordSet(recordset, Sql, connection, CursorType.adOpenDynamic, LockType.adLockPessimistic)
            Else
                HasData = OpenRecordsetEx(connection, recordset, Sql)
            End If

            If HasData Then
                _isRecordLoading = False
                Dim strNode As String
                Dim DomainName As String

                If Not recordset.EOF Then
                    Do While Not recordset.EOF
                        strNode = String.Empty
                        ' ToString on a DBNull value gives an empty string, so the test below
                        ' skips both null and blank host names.
                        strNode = recordset("Host Name").value.ToString
                        If IsDBNull(recordset("Host Name").value) = False And String.IsNullOrEmpty(strNode) = False Then
                            ' currentNode is not assigned inside this loop, so each row takes the
                            ' Else branch and selects its domain node first.
                            If currentNode IsNot Nothing Then
                                currentNode.ImageKey = "unchecked"
                                currentNode.SelectedImageKey = "unchecked"
                            Else
                                ' Takes the text from the second character up to just before the
                                ' first backslash. For "#CORP\PC01" InStr is 6, so Mid(…, 2, 4)
                                ' gives "CORP", which SelectNodeByText then selects.
                                DomainName = Mid(recordset("Host Name").value, 2, InStr(recordset("Host Name").value, "\") - 2)
                                Call SelectNodeByText(DomainName, False)
                            End If
                            ' Finds the node whose key matches the trimmed host name anywhere in
                            ' the tree and negates its Checked value, since IIf(x = True, False,
                            ' True) is Not x. Two rows for the same host therefore toggle it
                            ' twice.
                            tvwEnterprise.Nodes.Find(Trim(recordset("Host Name").value), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(recordset("Host Name").value), True)(0).Checked = True, False, True)
                            ' The synthetic click uses MouseButtons.None and zero coordinates and
                            ' passes the same found node, so HandleNodeMouseClick treats the
                            ' toggled node as the clicked one.
                            Call HandleNodeMouseClick(Me.tvwEnterprise, New TreeNodeMouseClickEventArgs(Me.tvwEnterprise.Nodes.Find(Trim(recordset("Host Name").value), True)(0), Windows.Forms.MouseButtons.None, 0, 0, 0))
                        End If
                        recordset.MoveNext()
                    Loop
                End If
                ' The recordset and then its connection are closed with helpers from the same
                ' backend family that opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(recordset, True)
                Else
                    Call CloseRecordsetEx(recordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(connection)
            Else
                Call CloseDBConnectionEx(connection)
            End If
        End If
        Call LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

#End Region

#Region "Events"

    Private Sub OnBlankClickPlaceholder(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Private Sub OnBlankKeyDownPlaceholder(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    End Sub
    Private Sub OnBlankMouseDownPlaceholder(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

    End Sub
    ''' <summary>
    ''' Re-enumerates the forest domains and refills tvwEnterprise only when that succeeds. When
    ''' domain selection is allowed, domain nodes use the "unchecked" image and SetDefault gets True
    ''' for cmdOK; otherwise they use "computers" and SetDefault gets False.
    ''' </summary>
    Private Sub AddForestDomains(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If ADConnectionManager.EnumerateDomainsInForest() = True Then
                If gobjReportInfo.AllowDomainSelection Then
                    Call FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    Call SetDefault(cmdOK, True)
                Else
                    Call FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                    Call SetDefault(cmdOK, False)
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "tsbmnuAddForest_Click")
        End Try
    End Sub

    Private Sub OnBlankLoadPlaceholder(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim RetUserName As String = String.Empty
    End Sub

    Private Sub ClearDomainProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call ClearDomainProfile(False)
    End Sub
    ''' <summary>
    ''' Does the same refill as AddForestDomains but without calling EnumerateDomainsInForest first.
    ''' </summary>
    Private Sub RefreshDomainTree(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If gobjReportInfo.AllowDomainSelection Then
            Call FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            Call SetDefault(cmdOK, True)
        Else
            Call FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            Call SetDefault(cmdOK, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs on AddDomainsButton clicks. Scan-profile computers grouped by domain are filled first,
    ''' then the domain list with a separator, and both use the image key chosen by
    ''' AllowDomainSelection.
    ''' </summary>
    Private Sub RefreshScanProfileTree(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsButton.Click

        Dim strExprLDAP As String = ""
        Dim RootSelected As Boolean = False
        Call ADConnectionManager.GetBindingOptions(strExprLDAP, RootSelected, Nothing)
        If gobjReportInfo.AllowDomainSelection Then

            Call FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True)
            Call FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            Call SetDefault(cmdOK, True)
        Else
            Call FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True)
            Call FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            Call SetDefault(cmdOK, False)
        End If
    End Sub


    ''' <summary>
    ''' Validates the selection in objTreeview against the evaluation lists and returns True only
    ''' when every lookup passes. With blnHasRootNode True the walk starts at the first child of the
    ''' second top-level node, otherwise at the first top-level node, and it follows NextNode
    ''' siblings. A node counts as selected by Checked when the tree shows check boxes, otherwise by
    ''' an image key of "checked". A Nothing tree, an empty tree or a raised error leaves the result
    ''' at its default False.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection_RT(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        On Error GoTo Errorhandler

        Dim blnSomeHostSelected As Boolean
        Dim blnIsHostNotExists As Boolean
        Dim blnCheckState As Boolean = False
        Dim blnTorchState As Boolean = False
        Dim blnLoadHostChildNodes As Boolean = False
        blnSomeHostSelected = False
        blnIsHostNotExists = False
        Dim dctTargetEvalComputers As New Dictionary(Of String, String)
        Dim UserTargetEvalComputer, DomainTargetEvalComuter As String
        UserTargetEvalComputer = String.Empty

        If objTreeview IsNot Nothing AndAlso objTreeview.Nodes.Count > 0 Then
            Dim DmainNode As TreeNode
            If blnHasRootNode Then
                ' With blnHasRootNode the domains sit under the second top-level node, so Nodes(1)
                ' must exist or the error handler runs.
                DmainNode = objTreeview.Nodes(1).FirstNode
            Else
                DmainNode = objTreeview.Nodes(0)
            End If
            If DmainNode IsNot Nothing Then

                Do Until DmainNode Is Nothing


                    Dim userNode As TreeNode
                    userNode = DmainNode.FirstNode
                    ' A domain with no children makes userNode Nothing, so reading ImageKey raises
                    ' an error that jumps to Errorhandler and ends the walk with False. When the
                    ' first child is keyed "torch", the hosts are not read one by one here.
                    If Not userNode.ImageKey = "torch" Then

                        Do Until userNode Is Nothing
                            blnTorchState = False
                            If objTreeview.CheckBoxes Then
                                blnTorchState = userNode.Checked
                            Else
                                blnTorchState = IIf(userNode.ImageKey = "checked", True, False)
                            End If
                            If blnTorchState AndAlso userNode.Parent IsNot Nothing Then
                                DomainTargetEvalComuter = userNode.Parent.Text
                                UserTargetEvalComputer = userNode.Text
                                If LookupEvaluationComputerList(UserTargetEvalComputer) = False Then
                                    blnIsHostNotExists = True
                                    ' This Exit Do leaves only the host loop; the domain's own
                                    ' check below still runs before the outer loop moves on.
                                    Exit Do
                                End If

                            End If
                            userNode = userNode.NextNode
                        Loop
                    End If


                    blnCheckState = False
                    If objTreeview.CheckBoxes Then
                        blnCheckState = DmainNode.Checked
                    Else
                        blnCheckState = IIf(DmainNode.ImageKey = "checked", True, False)
                    End If
                    If blnCheckState Then
                        DomainTargetEvalComuter = DmainNode.Text

                        ' When the domain's hosts are still under a "torch" first child,
                        ' FillTreeWithComputersEX loads them into tvwEnterprise with the
                        ' "greencomputer" image before SetChildNodes is called with True for the
                        ' domain.
                        If DmainNode.FirstNode.ImageKey = "torch" Then
                            Call FillTreeWithComputersEX(tvwEnterprise, DmainNode, False, "greencomputer", "", True)
                        End If
                        Call SetChildNodes(DmainNode, True)

                        ' Collection scans all of tvwEnterprise, not only objTreeview.
                        ' dctTargetEvalComputers is not cleared between domains, so each checked
                        ' domain adds to the servers gathered for earlier ones, and the list check
                        ' covers all of them.
                        Call CollectSelectedEvalServers(tvwEnterprise, dctTargetEvalComputers)

                        If LookupEvaluationListtoSelectedList(dctTargetEvalComputers) = False Then
                            blnIsHostNotExists = True
                            ' This Exit Do belongs to the domain loop, so the first failed list
                            ' check stops the whole walk.
                            Exit Do
                        End If
                    End If
                    DmainNode = DmainNode.NextNode
                Loop
                If blnIsHostNotExists = False Then
                    EnumerateAndValidateHostSelection_RT = True
                Else
                    EnumerateAndValidateHostSelection_RT = False
                End If

            End If

        End If

        Exit Function
Errorhandler:

        Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")

    End Function

    ''' <summary>
    ''' Walks objTreeview in the same order and with the same selection tests as
    ''' EnumerateAndValidateHostSelection_RT but makes no lookups, so blnIsHostNotExists keeps its
    ''' False start. The result is True after any completed pass, including a Nothing or empty tree.
    ''' Only a raised error, such as one from a childless domain node, leaves it at False.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        On Error GoTo Errorhandler

        Dim blnSomeHostSelected As Boolean
        Dim blnIsHostNotExists As Boolean
        Dim blnCheckState As Boolean = False
        Dim blnTorchState As Boolean = False
        Dim blnLoadHostChildNodes As Boolean = False
        blnSomeHostSelected = False
        blnIsHostNotExists = False
        Dim dctTargetEvalComputers As New Dictionary(Of String, String)
        Dim UserTargetEvalComputer, DomainTargetEvalComuter As String
        UserTargetEvalComputer = String.Empty

        If objTreeview IsNot Nothing AndAlso objTreeview.Nodes.Count > 0 Then
            Dim DmainNode As TreeNode
            If blnHasRootNode Then
                DmainNode = objTreeview.Nodes(1).FirstNode
            Else
                DmainNode = objTreeview.Nodes(0)
            End If
            If DmainNode IsNot Nothing Then

                Do Until DmainNode Is Nothing


                    Dim userNode As TreeNode
                    userNode = DmainNode.FirstNode
                    If Not userNode.ImageKey = "torch" Then

                        Do Until userNode Is Nothing
                            blnTorchState = False
                            If objTreeview.CheckBoxes Then
                                blnTorchState = userNode.Checked
                            Else
                                blnTorchState = IIf(userNode.ImageKey = "checked", True, False)
                            End If
                            If blnTorchState AndAlso userNode.Parent IsNot Nothing Then
                                DomainTargetEvalComuter = userNode.Parent.Text
                                UserTargetEvalComputer = userNode.Text


                            End If
                            userNode = userNode.NextNode
                        Loop
                    End If

                    blnCheckState = False
                    If objTreeview.CheckBoxes Then
                        blnCheckState = DmainNode.Checked
                    Else
                        blnCheckState = IIf(DmainNode.ImageKey = "checked", True, False)
                    End If
                    If blnCheckState Then
                        DomainTargetEvalComuter = DmainNode.Text
                    End If

                    DmainNode = DmainNode.NextNode
                Loop
                If blnIsHostNotExists = False Then
                    EnumerateAndValidateHostSelection = True
                Else
                    EnumerateAndValidateHostSelection = False
                End If

            End If

        End If

        ' Unlike in the _RT version, the result is also set here, outside the tree checks, so
        ' skipping the walk still yields True.
        If blnIsHostNotExists = False Then
            EnumerateAndValidateHostSelection = True
        Else
            EnumerateAndValidateHostSelection = False
        End If

        Exit Function
Errorhandler:

        Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")

    End Function


    ''' <summary>
    ''' Gathers every checked node tagged "server" anywhere in the tree into SelectedComputers. Each
    ''' top-level node is tested here and again inside SearchSubNodes, so a checked node is offered
    ''' twice; the ContainsKey test in AddSelecetedPermisisonstoDictionary keeps one entry for it.
    ''' </summary>
    Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim NodeTag As TreeNode

        Try
            For Each NodeTag In tvwItems.Nodes
                If NodeTag.Checked Then
                    Call AddSelecetedPermisisonstoDictionary(NodeTag, SelectedComputers)
                    ' Searching any more sub nodes exists for this currentnode...
                End If
                Call SearchSubNodes(NodeTag, SelectedComputers)
            Next
            Exit Sub
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "CollectSelectedEvalServers")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a node only when its Tag equals "server", ignoring case; a Nothing Tag fails the
    ''' comparison. The key is the node text and the value is its parent's text, which is empty for
    ''' a top-level node. When two domains hold computers with the same text, the first one reached
    ''' keeps the entry.
    ''' </summary>
    Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim strTagName As String
        Dim CompName As String = String.Empty
        Dim ParentNodename As String = String.Empty
        Try
            strTagName = CurrentNode.Tag
            If String.Equals("server", strTagName, StringComparison.InvariantCultureIgnoreCase) Then
                CompName = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    ParentNodename = CurrentNode.Parent.Text
                End If
                If SelectedComputers.ContainsKey(CompName) = False Then
                    SelectedComputers.Add(CompName, ParentNodename)
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub

    ''' <summary>
    ''' Recurses depth-first through every descendant of PresentNode. The node itself and each child
    ''' are offered once before the recursive call and once inside it, which is why the add step
    ''' must ignore duplicates. An error is caught at the level where it occurs, so that level's
    ''' remaining children are skipped but the caller's loop goes on with the next sibling.
    ''' </summary>
    Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim Tnode As TreeNode
        Try
            If PresentNode.Checked Then
                Call AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each Tnode In PresentNode.Nodes
                    If Tnode.Checked Then
                        Call AddSelecetedPermisisonstoDictionary(Tnode, SelectedComputers)
                    End If
                    Call SearchSubNodes(Tnode, SelectedComputers)
                Next
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "SearchSubNodes")
        End Try
    End Sub

    ' Enumerates the share folder list of a specific computer.
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Dim ClnSeletedComputer As List(Of String)
        ' The collection is created on first use, so later share entries have somewhere to go.
        If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection
        Dim reportNumber As Short
        ' Strips "Report" from REPORT_ID and converts the rest, so "Report225" becomes 225. Text
        ' that CShort cannot convert raises an exception, and this method has no handler for it.
        reportNumber = CShort(Replace(REPORT_ID, "Report", ""))

        ' Only report numbers above 220 enumerate shares; for 220 or lower the method returns
        ' without loading anything.
        If reportNumber > 220 Then
            Dim dctEnumerateList As Dictionary(Of String, String)
            ClnSeletedComputer = New List(Of String)
            dctEnumerateList = New Dictionary(Of String, String)
            ' The list is new, so this always adds strServerName, giving a one-item list for
            ' helpers that take many computers.
            If Not ClnSeletedComputer.Contains(strServerName) Then
                ClnSeletedComputer.Add(strServerName)
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Without refresh, enumeration runs only when some computer lacks a tblStatus row for
            ' this report, so earlier results are reused. With refresh it always runs and passes
            ' True on to the enumerator.
            If Not blnIsRefresh Then

                ' IIf evaluates both names but passes the Enumerator file name for MDB and the
                ' single SQL database name otherwise. HasMissingShareRecords drops the table
                ' prefix itself for MDB.
                If HasMissingShareRecords(ClnSeletedComputer, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) Then
                    Call CollectFolderSelections(ClnSeletedComputer, False)
                End If
            Else
                Call CollectFolderSelections(ClnSeletedComputer, True)
            End If

            ' Loads the server's shares under ReferenceNode from the same Enumerator storage,
            ' whether or not collection ran above.
            Call LoadSharesForServers(ClnSeletedComputer, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)
            ' OK is enabled only while at least one shared folder node in tvwEnterprise is
            ' selected after the load.
            Me.cmdOK.Enabled = IsAnySharedFolderSelectedInTreeview(Me.tvwEnterprise)

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as one computer has no tblStatus row for this report, and False for an
    ''' empty list or when every computer has a row. RepName keeps the text after its first hyphen,
    ''' so "Reports-Enumeration-Shares" gives "Enumeration-Shares"; with no hyphen InStr is 0 and
    ''' the whole name is kept.
    ''' </summary>
    Private Function HasMissingShareRecords(ByRef SeletedComputers As List(Of String), ByRef RepName As String, ByRef DbName As String, ByVal Restab As String) As Boolean
        Dim blnMissing As Boolean = False
        Dim EnumeratedComputer As String
        Dim tempComputerName As String
        Dim reportName As String = String.Empty
        reportName = Mid(RepName, InStr(RepName, "-") + 1)
        If SeletedComputers.Count > 0 Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Restab is passed ByVal, so clearing it for MDB affects only this query and not
                ' the caller's value.
                Restab = String.Empty
            End If
            For Each EnumeratedComputer In SeletedComputers
                ' InStr returns a position, and any non-zero value counts as True. "CORP\PC01"
                ' keeps "PC01", while a name without a backslash loses its first character, so
                ' "#PC01" also gives "PC01".
                If InStr(EnumeratedComputer, "\") Then
                    tempComputerName = Mid(EnumeratedComputer, InStr(EnumeratedComputer, "\") + 1)
                Else
                    tempComputerName = Mid(EnumeratedComputer, 2)
                End If
                ' Src is matched as "\\" plus the shortened name, "\\PC01" in the example above,
                ' together with the shortened report name.
                Dim oSQL As String = "Select * from [" & Restab & "tblStatus]where [Src] = " & Quotes("\\" & tempComputerName) & "  And [ReportName] = " & Quotes(reportName)
                If HasData(oSQL, DbName) = False Then
                    blnMissing = True
                    Exit For
                End If
            Next
        End If
        HasMissingShareRecords = blnMissing

    End Function

    ''' <summary>
    ''' Builds one credential record per computer and hands them all to a new Enumerator, which
    ''' collects shared folders into the Enumerator storage. GStr_Resource and GStr_Tab are set on
    ''' the shared GObj_DataHandler before it is given to the Enumerator. A Nothing list collects
    ''' nothing, while an empty list still reaches CollectFolderWithDictionary with no machines.
    ''' </summary>
    Private Sub CollectFolderSelections(ByVal seletedComputers As List(Of String), ByVal blnIsRefresh As Boolean)
        Dim Enumerator As NTFSAuditorManager.Enumerator
        Dim CollectedMachinesList As List(Of DomainUserNameandPasswordInfo)
        Dim ComputerList() As [String] = Nothing
        CollectedMachinesList = New List(Of DomainUserNameandPasswordInfo)
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        Enumerator = New NTFSAuditorManager.Enumerator
        Enumerator.GObj_DataHandler = GObj_DataHandler
        If seletedComputers IsNot Nothing Then
            If seletedComputers.Count > 0 Then
                ReDim ComputerList(seletedComputers.Count - 1)
            End If

            For i As Integer = 0 To seletedComputers.Count - 1
                Dim CompName As String = String.Empty
                CompName = seletedComputers(i).ToString
                Dim tmpcomputer As String = String.Empty
                ' tmpcomputer keeps the full name so the domain part can still be read after
                ' CompName is shortened.
                tmpcomputer = CompName

                Dim computerCredentials As New DomainUserNameandPasswordInfo

                ' "CORP\PC01" splits into CompName "PC01" and DomName "CORP"; a name without a
                ' backslash keeps its full text and gets an empty DomName.
                If InStr(CompName, "\") Then
                    CompName = Mid(CompName, InStr(CompName, "\") + 1)
                End If
                ComputerList(i) = CompName
                Dim DomName As String = String.Empty

                If InStr(tmpcomputer, "\") Then
                    DomName = Mid(tmpcomputer, 1, InStr(tmpcomputer, "\") - 1)
                End If

                ' Credentials are looked up with the form's window handle and the domain part, and
                ' each result is added, one per input computer.
                computerCredentials = GetComputerDomainNameUserNamePasswordList(CompName, Handle.ToInt32, DomName)
                CollectedMachinesList.Add(computerCredentials)
            Next
            ' Makes sure the Enumerator storage exists before collecting. Backend values other
            ' than MDB and SQL skip this check.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If


            ' blnIsRefresh is passed through unchanged to the enumerator.
            Call Enumerator.CollectFolderWithDictionary(CollectedMachinesList, blnIsRefresh)
        End If
        Enumerator = Nothing
        ComputerList = Nothing
    End Sub

    ''' <summary>
    ''' Adds one share node under DomainNode unless a node keyed "*$^&amp;@" plus the share name
    ''' already exists there. The node's Tag holds the same marker followed by the domain name from
    ''' GetDomianName. A new SharedFolderInfo for the share is recorded in colSharedFoldersInfo.
    ''' </summary>
    Private Sub AddSharedFolderNode(ByVal ComputerName As String, ByVal SharePath As String, ByVal ShareFolderName As String, ByRef DomainNode As TreeNode, ByVal IsFromProfile As Boolean, ByVal ISADUser As Boolean)
        Dim Incldsub As Boolean
        Dim sublevel As Integer
        Dim strDomName As String = String.Empty
        Dim strCompName As String = String.Empty
        Incldsub = False
        sublevel = 0
        Try
            strDomName = GetDomianName(ComputerName, IsFromProfile)

            If SharePath.StartsWith("\\") Then
                strCompName = SharePath.Remove(0, 2)
            End If
            If DomainNode.Nodes.ContainsKey("*$^&@" & ShareFolderName) = False Then
                DomainNode.Nodes.Add("*$^&@" & ShareFolderName, ShareFolderName, "unchecked1", "unchecked1")
                DomainNode.Nodes.Item("*$^&@" & ShareFolderName).Tag = "*$^&@" & strDomName
                _currentSharedFolder = New SharedFolderInfo
                _currentSharedFolder.SharedFolderName = ShareFolderName
                Incldsub = _currentSharedFolder.IncludeSubFolders
                sublevel = _currentSharedFolder.SubFolderLevel
                ' Collection keys are shared across all domain nodes. When another domain already
                ' registered the same lower-cased share name, this Add raises an error after the
                ' node was added above; the Catch logs it, and the reset of _currentSharedFolder
                ' below is skipped.
                colSharedFoldersInfo.Add(_currentSharedFolder, LCase(ShareFolderName))
                _currentSharedFolder = Nothing

            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "AddSharestoRespectiveDomain")
        End Try
    End Sub

#End Region

End Class
End Namespace
