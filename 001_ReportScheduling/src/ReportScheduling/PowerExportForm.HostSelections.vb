' Handles the host and account choices of the export form for a scheduled report, with every
' database step branching on BackEndDatabase: an Access (MDB) back end goes through ADODB objects
' and mGlob helpers with plain table names, while SQL Server goes through DatabaseHelper
' connections and qualified or prefixed table names. Expanding a domain in tvwUserListServers
' fills it on demand and re-evaluates whether Next may be enabled. Two loaders copy one server's
' accounts into lvwSelectedAccounts, skipping names already listed and stopping early once
' _cancelRequested is set. SaveHostSelections writes the SelectedDC and SelectedWk dictionaries as
' "domain\host" rows of tblHostsListForObjectEnum in the TempScheduleInfo database, and
' LoadHostSelections reads those rows back into the same dictionaries.
Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a node of the server tree is expanded, despite its name. A first child with the
    ''' "torch" image key marks a domain whose computers have not been read yet, so the fill runs
    ''' only while that marker is present; otherwise the handler goes straight to re-applying
    ''' existing inputs and refreshing the Next button.
    ''' </summary>
    Private Sub TreeViewAfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim CurrentNode As System.Windows.Forms.TreeNode
        CurrentNode = eventArgs.Node
        If CurrentNode.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.MessageLabel.Text = "Searching servers in '" & CurrentNode.Text & "' domain..."
            DatabaseHelper.FillTreeWithComputers(tvwUserListServers, CurrentNode, False, "greencomputer", "", True)
            ' Processes pending window messages so the status text and the filled tree get painted
            ' before the label is cleared on the next line.
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.MessageLabel.Text = ""
        End If
        Call SelectExistingInputs()
        If optSelectServer.Checked = True Then
            ' Next stays enabled only while some node at any depth is checked; when the server
            ' option is not chosen, the button keeps whatever state it had.
            cmdNext.Enabled = AnyNodeChecked(tvwUserListServers)
        End If
    End Sub
    Private Sub ResetKeyHandled(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Integer division by &H10000 moves the modifier flags of KeyData down to small numbers:
        ' Shift gives 1, Control 2, Alt 4, and Control+Shift gives 3.
        Dim Shift As Short = CInt(eventArgs.KeyData) \ &H10000
        _isInitialized2 = False
    End Sub

    ''' <summary>
    ''' Loads the accounts stored for one server into lvwSelectedAccounts. ServerName is stored with
    ''' a leading "\\", so strServerName must be the bare name: "SRV1" matches "\\SRV1". Errors are
    ''' logged and passed over, so a failure can leave the list partly filled.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        '''''This procedure reads account details from tblDCAllAccounts table
        On Error GoTo ErrHandler
        Dim strSQL As String = String.Empty
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        ' Only the MDB and SQL options are handled; for any other back end the list is left
        ' unchanged.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' On MDB the table lives in the database file opened from strDBName, so its name is
            ' unqualified.
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
            objConn = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")
            If NTFSAuditorCommon.mGlob.OpenConnection(objConn, strDBName) Then
                If NTFSAuditorCommon.mGlob.OpenRecordSet(objRS, strSQL, objConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) Then
                    Do While objRS.EOF = False
                        ' Tested once per row, so a cancel keeps the items already added and
                        ' leaves the rest of the recordset unread.
                        If _cancelRequested Then Exit Do
                        ' Duplicates are judged by account name alone, so the same name stored for
                        ' a second server is not added again and the tag keeps the first server.
                        If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, objRS("Account Name").value.ToString) = False Then
                            AddAccountItem(lvwSelectedAccounts, objRS("Account Name").value.ToString, objRS("Account Type").value.ToString, objRS("ServerName").value.ToString)
                            ' Selects the item just appended, which is always the last one in the
                            ' list.
                            Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRS.MoveNext()
                    Loop
                End If
            End If
            ' Runs whether or not the connection opened.
            NTFSAuditorCommon.mGlob.CloseConnection(objConn)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            ' On SQL Server strDBName names the database that qualifies the table, so a value like
            ' "Audit" reads from [Audit].dbo.[EnumerationtblDCAllAccounts].
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strServerName)
            If DatabaseHelper.OpenDBConnectionEx(objConn, strDBName) Then
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(objConn, objRS, strSQL) Then
                    Do While objRS.EOF = False
                        If _cancelRequested Then Exit Do
                        If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, objRS("Account Name").value.ToString) = False Then
                            AddAccountItem(lvwSelectedAccounts, objRS("Account Name").value.ToString, objRS("Account Type").value.ToString, objRS("ServerName").value.ToString)
                            Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRS.MoveNext()
                    Loop
                End If
                ' On this path the connection is closed only when it opened.
                DatabaseHelper.CloseDBConnectionEx(objConn)
            End If
        End If
        Exit Sub
ErrHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "AddDCAllAccountsListToListView")
        ' Resume Next continues at the statement after the one that raised the error, so the loop
        ' and the close still run after a logged failure.
        Resume Next
    End Sub
    ''' <summary>
    ''' Appends one account row: ItemName becomes both the key and the text, ItemType the second
    ''' column, and ItemTag, the stored server name, that column's tag.
    ''' </summary>
    Private Sub AddAccountItem(ByRef ListViewObject As System.Windows.Forms.ListView, ByVal ItemName As String, ByVal ItemType As String, ByVal ItemTag As String)
        Dim ListItemObj As System.Windows.Forms.ListViewItem = ListViewObject.Items.Add(ItemName, ItemName, "")
        ' An item just created from text holds a single subitem, its own text at index 0, so for
        ' new items the Else branch runs and places the type at index 1.
        If ListItemObj.SubItems.Count > 1 Then
            ListItemObj.SubItems.Item(0).Text = ItemType
            ListItemObj.SubItems.Item(0).Tag = ItemTag
        Else
            Dim listItem2 As New System.Windows.Forms.ListViewItem.ListViewSubItem()
            listItem2.Text = ItemType
            listItem2.Tag = ItemTag
            ListItemObj.SubItems.Insert(1, listItem2)
        End If
    End Sub
    ''' <summary>
    ''' Same load as AddDCAllAccountsListToListView but reading workstation accounts from
    ''' tblAllAccounts, or EnumerationtblAllAccounts on SQL Server; ServerName is passed bare and
    ''' matched against "\\" plus it. An account name already listed, including one added by the DC
    ''' loader, is skipped.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        '''''This procedure reads account details from tblAllAccounts table for input servers
        On Error GoTo ErrHandler
        Dim strSQL As String = String.Empty
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
            objConn = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")
            If NTFSAuditorCommon.mGlob.OpenConnection(objConn, strDBName) Then
                If NTFSAuditorCommon.mGlob.OpenRecordSet(objRS, strSQL, objConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockBatchOptimistic) Then
                    Do While objRS.EOF = False
                        ' As in the DC loader, a cancel stops before the next row and keeps what
                        ' was added.
                        If _cancelRequested Then Exit Do
                        If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, objRS("Account Name").value.ToString) = False Then
                            AddAccountItem(lvwSelectedAccounts, objRS("Account Name").value.ToString, objRS("Account Type").value.ToString, objRS("ServerName").value.ToString)
                            Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRS.MoveNext()
                    Loop
                End If
            End If
            NTFSAuditorCommon.mGlob.CloseConnection(objConn)
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
            If DatabaseHelper.OpenDBConnectionEx(objConn, strDBName) Then
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(objConn, objRS, strSQL) Then
                    Do While objRS.EOF = False
                        If _cancelRequested Then Exit Do
                        If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, objRS("Account Name").value.ToString) = False Then
                            AddAccountItem(lvwSelectedAccounts, objRS("Account Name").value.ToString, objRS("Account Type").value.ToString, objRS("ServerName").value.ToString)
                            Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                        objRS.MoveNext()
                    Loop
                End If
                DatabaseHelper.CloseDBConnectionEx(objConn)
            End If
        End If
        Exit Sub
ErrHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "AddAllWksAccountsListToListView")
        ' Errors are logged under this method's name and the load goes on, so the list can end
        ' partly filled.
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns True as soon as any node, top level or nested, is checked, and False for an empty
    ''' tree. The flag starts False and is passed by reference to SearchCheckedNode, which only ever
    ''' sets it to True, so it can be tested after each top-level subtree. Example: an unchecked
    ''' domain holding one checked server gives True after that domain's subtree.
    ''' </summary>
    Private Function AnyNodeChecked(ByRef WindowsTree As System.Windows.Forms.TreeView) As Boolean
        Dim CheckedTag As Boolean = False
        Dim CurrentNode As System.Windows.Forms.TreeNode
        For Each CurrentNode In WindowsTree.Nodes
            If CurrentNode.Checked Then
                CheckedTag = True
                Exit For
            Else
                ' Reached only for unchecked top-level nodes; SearchCheckedNode re-tests the
                ' node's own Checked, which is False here, then walks its children.
                SearchCheckedNode(CurrentNode, CheckedTag)
            End If
            If CheckedTag = True Then
                Exit For
            End If
        Next
        Return CheckedTag
    End Function
    ''' <summary>
    ''' Depth-first search from RootNode that sets CheckChildLogicalStatus to True on the first
    ''' checked node and returns at once. It never sets the flag back to False, so callers must pass
    ''' it in as False. Recursion goes as deep as the tree.
    ''' </summary>
    Private Sub SearchCheckedNode(ByVal RootNode As System.Windows.Forms.TreeNode, ByRef CheckChildLogicalStatus As Boolean)
        Dim eNode As System.Windows.Forms.TreeNode
        If RootNode.Checked Then
            CheckChildLogicalStatus = True
            Exit Sub
        End If
        For Each eNode In RootNode.Nodes
            SearchCheckedNode(eNode, CheckChildLogicalStatus)
            ' Leaves the sibling loop so no further branches are visited once a checked node is
            ' found.
            If CheckChildLogicalStatus = True Then Exit Sub
        Next
    End Sub
    ''' <summary>
    ''' Stores the current host selection of report strSetValueDCInfo: opens the TempScheduleInfo
    ''' database, removes the report's earlier rows of type sStyle, then adds one row per entry of
    ''' SelectedDC (profile "DC") and SelectedWk (profile "WKC"). Nothing is written when the
    ''' connection does not open. With no error handler, an error goes to the caller and may leave
    ''' the delete done with only some rows added.
    ''' </summary>
    Private Sub SaveHostSelections(ByVal strSetValueDCInfo As String, ByRef sStyle As String)
        Dim CheckedTag As Boolean
        Dim loConn As Object = Nothing
        Dim objRS As Object = Nothing
        Dim OpenTag As Boolean
        Dim strReportName As String = String.Empty
        CheckedTag = False
        OpenTag = False
        Dim strSQL As String
        Dim strTableResName As String = String.Empty
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            loConn = CreateObject("ADODB.Connection")
            ' On MDB strTableResName stays empty, so "[" & "" & "tblHostsListForObjectEnum]"
            ' becomes the plain [tblHostsListForObjectEnum].
            CheckedTag = NTFSAuditorCommon.mGlob.OpenConnection(loConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            CheckedTag = DatabaseHelper.OpenDBConnectionEx(loConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' On SQL Server this prefix goes in front of every table name used below.
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        ' Runs before SelectedDC and SelectedWk are read below, and even when the connection did
        ' not open.
        Call GetSelectedServers(tvwUserListServers)
        Dim key As String
        Dim workstationDomain As String
        If CheckedTag Then
            strReportName = strSetValueDCInfo
            ' Rows are written below with the fixed type "Reports-Enumeration-UserGroups", so this
            ' delete clears the report's earlier rows only when sStyle holds that same value.
            loConn.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(sStyle), , adExecuteNoRecords)
            ' Keys are host names and values their domains; TryGetValue reads the domain of a key
            ' taken from the same dictionary.
            For Each key In SelectedDC.Keys
                strReportName = strSetValueDCInfo
                Dim controllerDomain As String = String.Empty
                SelectedDC.TryGetValue(key, controllerDomain)
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    objRS = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 matches no row, so the recordset opens empty with only the
                    ' table's columns, ready for AddNew. A recordset is opened and closed for each
                    ' host.
                    OpenTag = NTFSAuditorCommon.mGlob.OpenRecordSet(objRS, "Select * from tblHostsListForObjectEnum where 1=2", loConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    OpenTag = NTFSAuditorCommon.mGlob.OpenRecordsetEx(loConn, objRS, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")
                End If
                If OpenTag Then
                    strSQL = Nothing
                    objRS.AddNew()
                    ' Example: key "DC01" with domain "CORP" is stored as "CORP\DC01", the form
                    ' LoadHostSelections splits at the first backslash; an empty domain gives
                    ' "\DC01", which loads back as host "DC01" with an empty domain.
                    objRS("Host Name") = controllerDomain & "\" & key
                    objRS("Report Name") = strReportName
                    objRS("Enum Object Type") = "Reports-Enumeration-UserGroups"
                    objRS("HostOption") = 0
                    objRS("ProfileName") = "DC"
                    objRS.Update()
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(objRS, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(objRS)
                    End If
                End If
            Next
            ' strReportName still holds strSetValueDCInfo here, so workstation rows carry the same
            ' report name as the controller rows.
            For Each key In SelectedWk.Keys
                workstationDomain = ""
                SelectedWk.TryGetValue(key, workstationDomain)
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    objRS = CreateObject("ADODB.Recordset")
                    OpenTag = NTFSAuditorCommon.mGlob.OpenRecordSet(objRS, "Select * from tblHostsListForObjectEnum where 1=2", loConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    OpenTag = NTFSAuditorCommon.mGlob.OpenRecordsetEx(loConn, objRS, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")
                End If
                If OpenTag Then
                    strSQL = Nothing
                    objRS.AddNew()
                    objRS("Host Name") = workstationDomain & "\" & key
                    objRS("Report Name") = strReportName
                    objRS("Enum Object Type") = "Reports-Enumeration-UserGroups"
                    objRS("HostOption") = 0
                    ' This profile value is what LoadHostSelections uses to put the host back into
                    ' SelectedWk instead of SelectedDC.
                    objRS("ProfileName") = "WKC"
                    objRS.Update()
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(objRS, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(objRS)
                    End If
                End If
            Next
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(loConn)
            Else
                DatabaseHelper.CloseDBConnectionEx(loConn)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reads every stored row of report strReportName, whatever its Enum Object Type, and merges
    ''' the hosts into SelectedDC or SelectedWk by ProfileName. The dictionaries are not cleared
    ''' first, and hosts already present keep their old domain. On Error Resume Next passes over
    ''' each failing statement, so the cursor is restored at the end even after an error.
    ''' </summary>
    Private Sub LoadHostSelections(ByRef strReportName As String)
        On Error Resume Next
        Dim Foundtag As Boolean
        Dim CheckedTag As Boolean
        Dim loAppConn As Object = Nothing
        Dim loRs As Object = Nothing
        Dim OpenTag As Boolean
        Dim strSQL As String
        Dim hostEntry As String
        Dim hostName As String
        Dim strProfileName As String
        Dim strTableResName As String = String.Empty
        CheckedTag = False
        OpenTag = False
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            loAppConn = CreateObject("ADODB.Connection")
            CheckedTag = NTFSAuditorCommon.mGlob.OpenConnection(loAppConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            CheckedTag = DatabaseHelper.OpenDBConnectionEx(loAppConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        strSQL = "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName)
        If CheckedTag Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                loRs = CreateObject("ADODB.Recordset")
                OpenTag = NTFSAuditorCommon.mGlob.OpenRecordSet(loRs, strSQL, loAppConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                OpenTag = NTFSAuditorCommon.mGlob.OpenRecordsetEx(loAppConn, loRs, strSQL)
            End If
            If OpenTag Then
                Foundtag = loRs.EOF
                Do While loRs.EOF = False
                    strProfileName = CStr(loRs("ProfileName").Value).ToString
                    hostEntry = CStr(loRs("Host Name").Value)
                    ' Splits at the first backslash: "CORP\DC01" gives hostName "DC01" and hostDomain
                    ' "CORP". Without a backslash InStr returns 0 and the Mid length on the next
                    ' line becomes -1, which raises an error that On Error Resume Next passes
                    ' over.
                    hostName = Mid(hostEntry, InStr(hostEntry, "\") + 1)
                    Dim hostDomain As String = Mid(hostEntry, 1, InStr(hostEntry, "\") - 1)
                    ' Rows whose ProfileName is neither "DC" nor "WKC" are read but ignored.
                    If strProfileName = "DC" Then
                        ' A row stored as "CORP\" gives an empty host name and is skipped; a host
                        ' name seen twice keeps the domain from its first row.
                        If Not SelectedDC.ContainsKey(hostName) And Not String.IsNullOrEmpty(hostName) Then SelectedDC.Add(hostName, hostDomain)
                    ElseIf strProfileName = "WKC" Then
                        If Not SelectedWk.ContainsKey(hostName) And Not String.IsNullOrEmpty(hostName) Then SelectedWk.Add(hostName, hostDomain)
                    End If
                    loRs.MoveNext()
                Loop
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(loRs, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(loRs)
                End If
            End If
            ' Inside the CheckedTag test, so the connection is closed only when it opened.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(loAppConn)
            Else
                DatabaseHelper.CloseDBConnectionEx(loAppConn)
            End If
        End If
        DatabaseHelper.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub
End Class
End Namespace
