' Replays the saved selections of one schedule tab onto the tvwEnterprise tree. Both routines open
' the TempScheduleInfo store, through ADODB when the back end is MDB and through the Ex helpers
' otherwise, and read the tblSchedules rows whose STab matches the tab. For each source row they
' set a node's check and pass the node to ToggleNodeCheck as a synthetic click.
' PopulateScheduleNodes can also expand a source into its host nodes, using
' UpdateScheduleStatusInActive to clear the domain node first. While this runs, redraw is
' suspended with LockWindowUpdate and a wait cursor is shown.
Option Strict Off
Option Explicit On
Namespace DomainTreeForms
Partial Public Class DomainTreeForm
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Inverts the check of each saved source node of the tab. Src Name holds a tree node key,
	''' which is looked up in tvwEnterprise with Nodes.Find. Under On Error Resume Next, a key with
	''' no matching node makes the (0) indexing fail, and that step is skipped instead of ending the
	''' loop.
	''' </summary>
	Private Sub ToggleScheduleSourceNodes(ByRef targetTree As Object, ByRef scheduleTab As String, ByRef checkHosts As Boolean)
		On Error Resume Next
		
		Dim isConnected As Boolean
		Dim connection As Object = Nothing
		Dim scheduleRecords As Object = Nothing
		Dim isOpened As Boolean
		Dim xParentNode As System.Windows.Forms.TreeNode = Nothing
		isConnected = False
		isOpened = False
		Dim lShortcut_Renamed As String
		Dim stDB As String = String.Empty
		' The wait cursor and redraw lock stay until the end of the method. On Error Resume Next
		' lets the code reach the lines that undo them even after a failed step.
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		LockWindowUpdate(Me.Handle.ToInt32)
		' The value MDB selects the ADODB path. Other values use the Ex helpers, which also need
		' the table-name prefix kept in stDB.
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			connection = CreateObject("ADODB.Connection")
			isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))
		Else
			isConnected = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
			stDB = _dataHandler.GetTableResName("TempScheduleInfo")
		End If
        If isConnected Then
            ' The table name is stDB followed by tblSchedules. On the MDB path stDB stays empty,
            ' so it is plain tblSchedules.
            lShortcut_Renamed = "Select * from [" & stDB & "tblSchedules] where [STab] = " & Quotes(scheduleTab)
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				scheduleRecords = CreateObject("ADODB.Recordset")
				isOpened = NTFSAuditorCommon.mGlob.OpenRecordSet(scheduleRecords, lShortcut_Renamed, connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic, NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
			Else
				isOpened = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, scheduleRecords, lShortcut_Renamed)
			End If
            If isOpened Then
                _ignoreNodeClick = False
                If Not scheduleRecords.EOF Then
                    Do While Not scheduleRecords.EOF
                        If Not xParentNode Is Nothing Then
                            xParentNode.ImageKey = "unchecked"
                            xParentNode.SelectedImageKey = "unchecked"
                        Else
                            ' Takes the domain part of the key: one prefix character, then the
                            ' text up to the backslash. For "DCORP\PC1", InStr gives 6, and Mid
                            ' from position 2 for 4 characters yields "CORP".
                            SelectDomainNode(Mid(scheduleRecords("Src Name").value, 2, InStr(scheduleRecords("Src Name").value, "\") - 2), False)
                        End If
                        ' Inverts the current state rather than setting it, so replaying the same
                        ' tab twice returns each node to where it started.
                        tvwEnterprise.Nodes.Find(Trim(scheduleRecords("Src Name").value), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(scheduleRecords("Src Name").value), True)(0).Checked, False, True)
                        ' Mouse-button None with zero clicks and coordinates makes a click event
                        ' for this node, so ToggleNodeCheck processes the check just set.
                        ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(scheduleRecords("Src Name").value), True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                        scheduleRecords.MoveNext()
                    Loop
                End If
                ' The recordset is closed before the connection it was opened on. Each close runs
                ' only if its matching open succeeded.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(scheduleRecords, True)
                Else
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(scheduleRecords)
                End If
            End If
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)
            End If
        End If
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
	End Sub
	''' <summary>
	''' Applies a tab's saved sources to the tree. With checkHosts False, each source only has its
	''' domain node cleared. With checkHosts True, GetDomainScanOption decides for each source: 0
	''' selects the whole domain through SelectDomainNode. Any other value clears the domain node
	''' and checks each host listed for it in tblDomainSummaryHostsList instead.
	''' </summary>
	Private Sub PopulateScheduleNodes(ByRef targetTree As Object, ByVal scheduleTab As String, ByVal checkHosts As Boolean)
		On Error Resume Next
		
		Dim isConnected As Boolean
		Dim connection As Object = Nothing
		Dim scheduleRecords As Object = Nothing
		Dim hostRecords As Object = Nothing
		Dim hostsOpened As Boolean
		Dim isOpened As Boolean
		Dim scanOption As Short
		Dim xParentNode As System.Windows.Forms.TreeNode = Nothing
        isConnected = False
        isOpened = False
		hostsOpened = False
		Dim lShortcut_Renamed As String
        Dim stDB As String = String.Empty
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		LockWindowUpdate(Me.Handle.ToInt32)
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			connection = CreateObject("ADODB.Connection")
			isConnected = NTFSAuditorCommon.mGlob.OpenConnection(connection, _dataHandler.DbName("TempScheduleInfo"))
		Else
			isConnected = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(connection, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
			stDB = _dataHandler.GetTableResName("TempScheduleInfo")
		End If
        If isConnected Then
            lShortcut_Renamed = "Select * from [" & stDB & "tblSchedules] where [STab] = " & Quotes(scheduleTab)
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				scheduleRecords = CreateObject("ADODB.Recordset")
				isOpened = NTFSAuditorCommon.mGlob.OpenRecordSet(scheduleRecords, lShortcut_Renamed, connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic, NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
			Else
				isOpened = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, scheduleRecords, lShortcut_Renamed)
			End If
            If isOpened Then
                _ignoreNodeClick = False
                If Not scheduleRecords.EOF Then
                    If checkHosts Then
                        Do While Not scheduleRecords.EOF
                            scanOption = GetDomainScanOption(scheduleRecords("Src Name").value, scheduleTab, "", True)
                            If scanOption = 0 Then
                                SelectDomainNode(scheduleRecords("Src Name").value, True)
                            Else
                                UpdateScheduleStatusInActive(scheduleRecords("Src Name").value)
                                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                    hostRecords = CreateObject("ADODB.Recordset")
                                    ' The host list is read over the same connection as the
                                    ' schedule rows. No table prefix is added here, which matches
                                    ' the empty stDB on the MDB path.
                                    hostsOpened = NTFSAuditorCommon.mGlob.OpenRecordSet(hostRecords, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " & Quotes(scheduleRecords("Src Name").value), connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly, NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
                                Else
                                    hostsOpened = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, hostRecords, "Select [Domain Name], [Host Name] from [" & stDB & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(scheduleRecords("Src Name").value))
                                End If
                                If hostsOpened Then
                                    Do While Not hostRecords.EOF
                                        ' Host keys are "D", the domain, a backslash and the host,
                                        ' so domain CORP and host PC1 give "DCORP\PC1". This is
                                        ' the same shape that ToggleScheduleSourceNodes splits
                                        ' with Mid.
                                        Dim hostKey As String = "D" & hostRecords("Domain Name").value & "\" & hostRecords("Host Name").value
                                        ' Reset before each Find. When no node has the key,
                                        ' indexing the empty result fails and the assignment is
                                        ' skipped. The Nothing left behind then sends control to
                                        ' SelectDomainNode for the domain.
                                        xParentNode = Nothing
                                        xParentNode = targetTree.Nodes.Find(hostKey, True)(0)
                                        If Not xParentNode Is Nothing Then
                                            xParentNode.Checked = False
                                        Else
                                            SelectDomainNode(hostRecords("Domain Name").value, False)
                                        End If
                                        ' When targetTree is tvwEnterprise and the node was found,
                                        ' it was just unchecked above, so this inversion leaves it
                                        ' checked before ToggleNodeCheck runs.
                                        tvwEnterprise.Nodes.Find(hostKey, True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(hostKey, True)(0).Checked = False, True, False)
                                        ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(hostKey, True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                                        hostRecords.MoveNext()
                                    Loop
                                    ' Each source's host recordset is closed before the next
                                    ' schedule row is read, so only one host recordset is open at
                                    ' a time.
                                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                                        NTFSAuditorCommon.mGlob.CloseRecordset(hostRecords, True)
                                    Else
                                        NTFSAuditorCommon.mGlob.CloseRecordsetEx(hostRecords)
                                    End If
                                End If
                            End If
                            scheduleRecords.MoveNext()
                        Loop
                    Else
                        Do While Not scheduleRecords.EOF
                            UpdateScheduleStatusInActive(scheduleRecords("Src Name").value)
                            scheduleRecords.MoveNext()
                        Loop
                    End If
                End If
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(scheduleRecords, True)
                Else
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(scheduleRecords)
                End If
            End If
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)
            End If
        End If
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		
	End Sub

	''' <summary>
	''' Marks a saved source's domain node inactive: its check is cleared and run through
	''' ToggleNodeCheck as if it had been clicked.
	''' </summary>
	Private Sub UpdateScheduleStatusInActive(ByVal Server As String)
		Dim nC As TreeNode
		' Needs at least one root node for Item(0). Only root nodes are compared, walking siblings
		' through NextNode, and they are matched by displayed Text rather than by key.
		nC = tvwEnterprise.Nodes.Item(0)
		While Not nC Is Nothing
			If nC.Text = Server Then
				nC.Checked = False
				Call ToggleNodeCheck(tvwEnterprise, New TreeNodeMouseClickEventArgs(nC, MouseButtons.None, 0, 0, 0))
				' Stops at the first matching root, so any later root with the same text is left
				' unchanged.
				Exit Sub
			End If
			nC = nC.NextNode
		End While
	End Sub

End Class
End Namespace
