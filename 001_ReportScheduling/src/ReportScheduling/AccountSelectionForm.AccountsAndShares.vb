' Manages the account- and share-selection side of a report scheduling form and writes the user's
' choices to the report configuration tables. SaveReportEntries walks the criteria trees, the
' account or criteria list and either the domain/server tree or a passed array, adding one
' tblReportConfig row per checked entry under the given ReportID. The list-view handlers move
' accounts between lvwAccountsList and lvwSelectedAccounts and call UpdateButtonStates after every
' change so the buttons match the list counts. EnumerateShares and EnumerateUserGroups feed the
' children of the "shares" or "dc" node of tvwSelected to an enumerator. LoadShareFolders and
' HasUnrecordedNodes then read or check the stored results.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility
Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Adds one tblReportConfig row per checked entry, each tagged with sNodeText as ReportID.
    ''' Account criteria are written only when bShowAccountCriteria is set. Server or group rows
    ''' come from the tree when varUserGroupCriteria is omitted, and from the array otherwise.
    ''' Nothing is written when the Reports connection fails to open.
    ''' </summary>
    Private Sub SaveReportEntries(ByRef sNodeText As String, ByRef bShowAccountCriteria As Boolean, Optional ByRef varUserGroupCriteria As Object = Nothing)
        Dim sCriteriaTag, sReportID As String
        Dim selectedOption As System.Windows.Forms.TreeView
        Dim siIndex, iCriteriaTag As Short
        Dim conn, rs As Object
        Dim myCurrentNode, mySubNode As System.Windows.Forms.TreeNode
        conn = Nothing
        rs = Nothing
        conn = CreateObject("ADODB.Connection")
        If OpenConnection(conn, GObj_DataHandler.DbName("Reports")) Then
            rs = CreateObject("ADODB.Recordset")
            OpenRecordSet(rs, "select * from tblReportConfig", conn, CursorType.adOpenDynamic, LockType.adLockPessimistic)
            'Check for Criteria1 meaning File audit rights replated
            If bShowAccountCriteria Then
                ' Each checked node of tvwCriteria1 gives a row carrying only Name and ReportID.
                For siIndex = 0 To tvwCriteria1.Nodes.Count() - 1
                    If tvwCriteria1.Nodes.Item(siIndex).Checked Then
                        rs.AddNew()
                        rs("Name") = tvwCriteria1.Nodes.Item(siIndex).Text
                        rs("ReportID") = sNodeText
                        rs.Update()
                    End If
                Next
                ' The number left after removing "Report" picks the second source list, and it
                ' must convert to a Short. For example, "Report12" gives 12, which selects
                ' tvwCriteria2, while "Report150" gives 150, which selects tvwAccounts.
                iCriteriaTag = Replace(sNodeText, "Report", "")
                If iCriteriaTag < 100 Then
                    selectedOption = tvwCriteria2
                Else
                    selectedOption = tvwAccounts
                End If
                For siIndex = 0 To selectedOption.Nodes.Count() - 1
                    If selectedOption.Nodes.Item(siIndex).Checked Then
                        rs.AddNew()
                        If iCriteriaTag < 100 Then
                            rs("Detail") = selectedOption.Nodes.Item(siIndex).Text
                        Else
                            ' A tagged account keeps only the text after its first backslash, so
                            ' "CORP\Admins" is stored as "Admins". When there is no backslash,
                            ' InStr returns 0 and Mid starts at 1, so the whole text is kept.
                            If selectedOption.Nodes.Item(siIndex).Tag = "" Then
                                rs("Detail") = selectedOption.Nodes.Item(siIndex).Text
                            Else
                                rs("Detail") = Mid(selectedOption.Nodes.Item(siIndex).Text, InStr(selectedOption.Nodes.Item(siIndex).Text, "\") + 1)
                            End If
                        End If
                        rs("ReportID") = sNodeText
                        rs.Update()
                    End If
                Next
            End If
            ' Without an explicit array, the tree is read from the first root node across its
            ' siblings. A root whose ImageKey is "checked" is stored as one Detail1 row and its
            ' children are skipped. Otherwise each checked child is stored on its own.
            If (IsNothing(varUserGroupCriteria)) Then
                mySubNode = tvwDomServers.Nodes.Item(0)
                While Not mySubNode Is Nothing
                    myCurrentNode = mySubNode.FirstNode
                    If mySubNode.ImageKey = "checked" Then
                        rs.AddNew()
                        rs("Detail1") = mySubNode.Text
                        rs("ReportID") = sNodeText
                        rs.Update()
                    Else
                        While Not myCurrentNode Is Nothing
                            If myCurrentNode.ImageKey = "checked" Then
                                rs.AddNew()
                                rs("Detail1") = myCurrentNode.Text
                                rs("ReportID") = sNodeText
                                rs.Update()
                            End If
                            myCurrentNode = myCurrentNode.NextNode
                        End While
                    End If
                    mySubNode = mySubNode.NextNode
                End While
            Else
                ' Empty array entries are skipped, and backslashes are removed from the rest, so
                ' "\\SRV1" becomes "SRV1".
                For siIndex = 0 To UBound(varUserGroupCriteria)
                    If varUserGroupCriteria(siIndex) <> "" Then
                        rs.AddNew()
                        rs("Detail1") = Replace(varUserGroupCriteria(siIndex), "\", "")
                        rs("ReportID") = sNodeText
                        rs.Update()
                    End If
                Next
            End If
            ' Closing happens only inside the branch where the connection opened, which matches
            ' the only path that created the recordset.
            CloseRecordset(rs, True)
            CloseConnection(conn)
        End If
    End Sub
    ''' <summary>
    ''' Maps the three server-scope radio buttons to a word. Any state other than the first two
    ''' buttons being checked gives "Single".
    ''' </summary>
    Public Function GetOption() As String
        If optDomServers0.Checked Then
            GetOption = "All"
        ElseIf optDomServers1.Checked Then
            GetOption = "Selected"
        Else
            GetOption = "Single"
        End If
    End Function
    ''' <summary>
    ''' Upper-cases every character typed into txtServerName by replacing the key in the event
    ''' arguments. The key is marked handled only when its code is 0.
    ''' </summary>
    Private Sub UpperCaseKeyPress2(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtServerName.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = Asc(UCase(Chr(KeyAscii)))
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Returns the host name of a domain controller for the domain, or "" when none is found. If
    ''' ARKMain.lst holds no tblServers rows for the domain, the ARKInfo component first fills that
    ''' list with the domain's computers, and only then is the ServerList database queried.
    ''' </summary>
    Private Function GetDomainController(ByRef sDomainName As String) As String
        Dim sFilter, sServerName As String
        Dim rs, Conn, oInfo As Object
        Conn = Nothing
        rs = Nothing
        GetDomainController = ""
        ' Single quotes in the domain name are doubled for the SQL literal, so a'b becomes a''b.
        ' The same escaping is repeated in the DC query below.
        sFilter = "Select * from tblServers where [Domain Name]='" & Replace(sDomainName, "'", "''") & "'"
        If Not HasData(sFilter, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True)) Then
            oInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            oInfo.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            oInfo.GetComputersInDomain(sDomainName, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True))
            oInfo = Nothing
        End If
        Conn = CreateObject("ADODB.Connection")
        rs = CreateObject("ADODB.Recordset")
        If OpenConnection(Conn, GObj_DataHandler.DbName("ServerList")) Then
            ' A value of 3 is ADO's client-side cursor location, set before the recordset is
            ' opened.
            rs.CursorLocation = 3
            If OpenRecordSet(rs, "Select * from tblServers where [Domain Name]='" & Replace(sDomainName, "'", "''") & "' and [Server Type] = 'DC'", Conn, CursorType.adOpenDynamic, LockType.adLockPessimistic) Then
                If Not rs.EOF Then
                    ' Only the first DC row is used when the domain has several.
                    GetDomainController = rs("Host Name").Value
                Else
                    ' When no DC row is found, the event is logged with code 995 and the function
                    ' keeps returning "".
                    NTFSAuditorCommon.mGlob.WriteToLog(995, sDomainName & " : Could not find domain controller for this domain.", "frmARKBuiltinReport", "GetDCName")
                End If
                CloseRecordset(rs, True)
            End If
            CloseConnection(Conn)
        End If


    End Function
    ''' <summary>
    ''' Keeps the controls in step with the lists. The add button, the show button and the three
    ''' type check boxes follow whether the available list has items, and the remove button follows
    ''' whether the selected list has items.
    ''' </summary>
    Private Sub UpdateButtonStates()
        If lvwAccountsList.Items.Count > 0 Then
            cmdAddAccntToList.Enabled = True
            cmdShowAccounts.Enabled = True
            chkUser.Enabled = True
            chkLocalGroup.Enabled = True
            chkGlobalGroup.Enabled = True
        Else
            cmdAddAccntToList.Enabled = False
            cmdShowAccounts.Enabled = False
            chkUser.Enabled = False
            chkLocalGroup.Enabled = False
            chkGlobalGroup.Enabled = False
        End If

        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If
    End Sub

    Private Sub RemoveListItemAt(ByRef VListView As System.Windows.Forms.ListView, ByRef VListIndex As Integer)

        VListView.Items.RemoveAt((VListIndex))

    End Sub

    ''' <summary>
    ''' Copies an account item into the target list under the same Name key. Items.Add creates an
    ''' item whose only subitem is its own text, so the usual path is the Else branch. That branch
    ''' inserts the source's subitem 1 (the account type) as the second column, so the source item
    ''' must carry that subitem.
    ''' </summary>
    Private Sub AddSelectedItems(ByRef VListView As System.Windows.Forms.ListView, ByRef VAddedItem As System.Windows.Forms.ListViewItem)

        Dim VTempItem As System.Windows.Forms.ListViewItem

        VTempItem = VListView.Items.Add(VAddedItem.Name, VAddedItem.Text, "")
        If VTempItem.SubItems.Count() > 1 Then
            VTempItem.SubItems.Item(0).Text = VAddedItem.SubItems(0).Text
        Else
            VTempItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, VAddedItem.SubItems(1).Text))
        End If

    End Sub

    ''' <summary>
    ''' Copies the first selected account into the selected list unless ListItemPresent already
    ''' reports its Name there. The new last item is then selected so a following Remove click acts
    ''' on it.
    ''' </summary>
    Private Sub AddAccountToSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddAccntToList.Click
        Dim alreadyExists As Boolean
        If (lvwAccountsList.Items.Count > 0) Then
            If lvwAccountsList.SelectedItems.Count > 0 AndAlso Not lvwAccountsList.SelectedItems.Item(0) Is Nothing Then
                alreadyExists = ListItemPresent(lvwSelectedAccounts, lvwAccountsList.SelectedItems.Item(0).Name)
                If (Not alreadyExists) Then
                    AddSelectedItems(lvwSelectedAccounts, lvwAccountsList.SelectedItems.Item(0))
                    lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count() - 1).Selected = True
                End If
            End If
        End If
        UpdateButtonStates()
        ' Cancel stays enabled only while at least one account is selected.
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count() > 0

    End Sub


    ''' <summary>
    ''' Removes the first selected account and then selects the last remaining item, so repeated
    ''' clicks keep emptying the list. Button states are refreshed even when nothing was removed.
    ''' </summary>
    Private Sub RemoveSelectedAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccntFromList.Click

        If lvwSelectedAccounts.Items.Count > 0 Then
            If lvwSelectedAccounts.SelectedItems.Count > 0 AndAlso Not lvwSelectedAccounts.SelectedItems.Item(0) Is Nothing Then
                RemoveListItemAt(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems.Item(0).Index)

                If lvwSelectedAccounts.Items.Count > 0 Then
                    lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count() - 1).Selected = True
                End If
            End If
        End If
        UpdateButtonStates()
        cmdCancel.Enabled = lvwSelectedAccounts.Items.Count() > 0

    End Sub


    ''' <summary>
    ''' Builds a comma-separated list of quoted account types from the three check boxes. For
    ''' example, with only chkUser checked, "'User'," is trimmed to "'User'". On Error Resume Next
    ''' lets any failing step be skipped without stopping the routine.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef VListview As System.Windows.Forms.ListView, ByRef VSelection As String, ByRef VDomainName As String)
        Dim VSelectionString As String
        On Error Resume Next
        VSelectionString = ""
        If chkUser.CheckState = System.Windows.Forms.CheckState.Checked Then
            VSelectionString = VSelectionString & "'" & "User" & "'" & ","
        End If
        If chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            VSelectionString = VSelectionString & "'" & chkGlobalGroup.Text & "'" & ","
        End If
        If chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            VSelectionString = VSelectionString & "'" & chkLocalGroup.Text & "'" & ","
        End If
        ' With no box checked the string stays empty and no trim is done, since trimming one
        ' character from "" would pass -1 to Left.
        If ISEmpty(VSelectionString) Then
        Else
            VSelectionString = Microsoft.VisualBasic.Left(VSelectionString, Len(VSelectionString) - 1)
        End If
        UpdateButtonStates()
    End Sub


    ''' <summary>
    ''' Sets both account lists to sorted, detail-view, full-row lists with a name column and a type
    ''' column. The columns split the control width 60/40 through a twips round-trip, so a 300-pixel
    ''' list gets columns of about 180 and 120 pixels.
    ''' </summary>
    Private Sub ConfigureListColumns()
        lvwAccountsList.HideSelection = False
        lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending
        lvwAccountsList.Sort()
        lvwAccountsList.LabelEdit = False
        lvwAccountsList.View = System.Windows.Forms.View.Details
        lvwAccountsList.FullRowSelect = True
        lvwAccountsList.Columns.Add("Account Name")
        lvwAccountsList.Columns.Add("Account Type")
        lvwAccountsList.Columns.Item(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAccountsList.Width()) * 0.6)
        lvwAccountsList.Columns.Item(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAccountsList.Width()) * 0.4)
        lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
        lvwSelectedAccounts.Sort()
        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")
        lvwSelectedAccounts.Columns.Item(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width()) * 0.6)
        lvwSelectedAccounts.Columns.Item(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width()) * 0.4)
    End Sub

    ''' <summary>
    ''' Sends the share names under the "shares" node of tvwSelected to the enumerator for
    ''' collection. The resource and tab are set on the shared data handler before the enumerator is
    ''' given that handler.
    ''' </summary>
    Private Sub EnumerateShares()
        'Check the selected Option and display directories accordingly


        Dim sShareArr As String() = Nothing
        Dim siIndex As Short
        Dim oEnumerator As Object
        Dim mySharesNode, myCurrentNode As System.Windows.Forms.TreeNode
        Dim sNodeText As String
        'Enumerate all selected directories.
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        oEnumerator = New NTFSAuditorManager.Enumerator()
        oEnumerator.GObj_DataHandler = GObj_DataHandler
        mySharesNode = tvwSelected.Nodes.Item("shares")
        If Not mySharesNode Is Nothing Then
            ' The array is sized to the child count. With no children it stays Nothing, the loop
            ' body never runs, and Collect receives Nothing.
            If mySharesNode.GetNodeCount(False) > 0 Then ReDim sShareArr(mySharesNode.GetNodeCount(False) - 1)
            siIndex = 0
            myCurrentNode = mySharesNode.FirstNode
            While Not myCurrentNode Is Nothing
                sNodeText = myCurrentNode.Text
                ' Only the part after the first backslash is sent, so "SRV1\Data" becomes "Data".
                If InStr(sNodeText, "\") Then
                    sNodeText = Mid(sNodeText, InStr(sNodeText, "\") + 1)
                End If
                sShareArr(siIndex) = sNodeText
                myCurrentNode = myCurrentNode.NextNode
                siIndex = siIndex + 1
            End While
            ' The enumerator tables are checked for the active back end before Collect
            ' writes to them.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            oEnumerator.Collect(sShareArr, False)
        End If
        oEnumerator = Nothing
        sShareArr = Nothing
    End Sub

    ''' <summary>
    ''' Fills lvwFolders with each Share Path in tblShares whose ServerName matches one of the
    ''' shares under the "shares" node. Matching rows are added through AddFolderToList with
    ''' _folderItems. If the node is missing or has no children, no query is run. On Error Resume
    ''' Next lets failing steps be skipped.
    ''' </summary>
    Private Sub LoadShareFolders(ByRef VListView As System.Windows.Forms.ListView, ByRef VDSNString As String, ByRef VDomainCollection As Microsoft.VisualBasic.Collection)

        Dim VErrorDescription As String
        Dim rs, oConnection As Object
        Dim mySharesNode, CurrentNode As System.Windows.Forms.TreeNode
        Dim sShareName, sWhereClause As String
        On Error Resume Next
        sWhereClause = ""
        sShareName = ""
        mySharesNode = tvwSelected.Nodes.Item("shares")
        If Not mySharesNode Is Nothing Then
            If mySharesNode.GetNodeCount(False) > 0 Then
                CurrentNode = mySharesNode.FirstNode
                While Not CurrentNode Is Nothing
                    sShareName = CurrentNode.Text
                    If InStr(sShareName, "\") Then
                        sShareName = Mid(sShareName, InStr(sShareName, "\") + 1)
                    End If
                    ' Each name gets a "\\" prefix and is passed through Quotes. The list is built
                    ' with a trailing comma that is cut off below, giving a list of the form
                    ' ("\\SRV1","\\SRV2") for the IN clause, with each item formatted by Quotes.
                    sWhereClause = sWhereClause & Quotes("\\" & sShareName) & ","
                    CurrentNode = CurrentNode.NextNode
                End While
            End If
        End If
        If Len(sWhereClause) <> 0 Then
            sWhereClause = "(" & Microsoft.VisualBasic.Left(sWhereClause, Len(sWhereClause) - 1) & ")"
            oConnection = CreateObject("ADODB.Connection")
            If OpenConnection(oConnection, VDSNString) Then

                rs = CreateObject("ADODB.Recordset")
                If OpenRecordSet(rs, "Select * from [tblShares] where [ServerName] in " & sWhereClause, oConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                    While Not rs.EOF()
                        AddFolderToList(lvwFolders, rs("Share Path").Value, _folderItems)
                        rs.MoveNext()
                    End While
                    CloseRecordset(rs, True)

                End If
                CloseConnection(oConnection)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works the same way as EnumerateShares, but reads the children of the "dc" node and sets the
    ''' user-group enumeration tab. The same rules apply: names are cut after the first backslash,
    ''' and with no children Nothing is passed to Collect.
    ''' </summary>
    Private Sub EnumerateUserGroups()
        'Check the selected Option and display domain accordingly
        'Enumerate all selected domains.
        Dim sShareArr As String() = Nothing
        Dim siIndex As Short
        Dim oEnumerator As Object
        Dim myDomServers, myCurrentNode As System.Windows.Forms.TreeNode
        Dim sNodeText As String
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        oEnumerator = New NTFSAuditorManager.Enumerator()
        oEnumerator.GObj_DataHandler = GObj_DataHandler
        myDomServers = tvwSelected.Nodes.Item("dc")
        If Not myDomServers Is Nothing Then
            If myDomServers.GetNodeCount(False) > 0 Then ReDim sShareArr(myDomServers.GetNodeCount(False) - 1)
            siIndex = 0
            myCurrentNode = myDomServers.FirstNode
            While Not myCurrentNode Is Nothing
                sNodeText = myCurrentNode.Text
                If InStr(sNodeText, "\") Then
                    sNodeText = Mid(sNodeText, InStr(sNodeText, "\") + 1)
                End If
                sShareArr(siIndex) = sNodeText
                myCurrentNode = myCurrentNode.NextNode
                siIndex = siIndex + 1
            End While
            ' The Enumerator tables are checked against whichever back end is active before
            ' Collect writes to them.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            oEnumerator.Collect(sShareArr, False)
        End If
        oEnumerator = Nothing
        sShareArr = Nothing
    End Sub
    ''' <summary>
    ''' Empties a 1-based VB Collection by removing item 1 until Count is 0. It then clears the
    ''' caller's variable through ByRef, and a Nothing argument returns at once.
    ''' </summary>
    Private Sub ClearFolderItems(ByRef VCommonDCollection As Microsoft.VisualBasic.Collection)
        If VCommonDCollection Is Nothing Then Exit Sub
        Do While VCommonDCollection.Count() > 0
            VCommonDCollection.Remove(1)
        Loop
        VCommonDCollection = Nothing
    End Sub
    ''' <summary>
    ''' Returns True as soon as a child of the given node has no tblStatus row for its source and
    ''' report name, and False when every child has one or there are no children.
    ''' </summary>
    Private Function HasUnrecordedNodes(ByRef trvDomains As System.Windows.Forms.TreeNode, ByRef sReportType As String, ByRef sDbString As String) As Boolean
        Dim VTempNode As System.Windows.Forms.TreeNode
        Dim VDomRptStatus As Boolean
        Dim VReportName, VDomainName As String
        VDomRptStatus = False
        ' The report name is the text after the first "-", so "Share-Audit" gives "Audit". Without
        ' a dash InStr returns 0 and the whole string is kept.
        VReportName = Mid(sReportType, InStr(sReportType, "-") + 1)
        If trvDomains.GetNodeCount(False) > 0 Then
            VTempNode = trvDomains.FirstNode
            Do While Not VTempNode Is Nothing
                ' A node with a backslash keeps the text after it. Otherwise its first character
                ' is dropped, so "XSRV1" becomes "SRV1", before the "\\" prefix is added for the
                ' Src match.
                If InStr(VTempNode.Text, "\") Then
                    VDomainName = Mid(VTempNode.Text, InStr(VTempNode.Text, "\") + 1)
                Else
                    VDomainName = Mid(VTempNode.Text, 2)
                End If
                If Not HasData("Select * from tblStatus where [Src] = " & Quotes("\\" & VDomainName) & "  And [ReportName] = " & Quotes(VReportName), sDbString) Then
                    VDomRptStatus = True
                    Exit Do
                End If
                VTempNode = VTempNode.NextNode
            Loop
        End If
        HasUnrecordedNodes = VDomRptStatus
    End Function
End Class
End Namespace
