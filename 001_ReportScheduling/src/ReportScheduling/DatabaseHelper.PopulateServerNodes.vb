' Fills a Windows Forms TreeView with the computers of one domain, read from a servers table in
' either an Access file or a SQL Server store, depending on the back-end setting. When the store
' has no rows for the domain, it first has a COM ARKInfo object enumerate the domain into that
' store, then reopens the table and reads the rows for the domain. Each row becomes a tree node,
' either grouped under a given domain node by server type or placed at the top level. Connections
' opened here are closed at the Cleanup label on both the normal and the error path.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Module DatabaseHelper
    ''' <summary>
    ''' Matched exactly against each row's Server Type column; it also serves as the key and Tag of
    ''' the group node for domain controllers.
    ''' </summary>
    Public Const DC_KEY As String = "DC"
    ''' <summary>
    ''' Key and Tag of the group node for every row whose Server Type is anything other than DC_KEY,
    ''' including an empty value.
    ''' </summary>
    Public Const WK_KEY As String = "WKC"
    Public Const DC_TEXT As String = "Domain Controllers"
    Public Const WK_TEXT As String = "Servers/Workstations"
    ''' <summary>
    ''' Key, Tag and ImageKey of the single child given to each new grouped computer node.
    ''' </summary>
    Public Const SHARE_TAG As String = "#SHARE#"
    ''' <summary>
    ''' Access form of the servers query. The domain filter is appended before the existence check,
    ''' while the later read uses its own literal query.
    ''' </summary>
    Public Const NTFS_MDB_COMPUTER_QUERY As String = "Select * from [tblServers]"

#Region " Get Computers in Domain "
    ''' <summary>
    ''' The return value is set to True before any store access. The error path and the early Exit
    ''' Function in the SQL branch therefore still return True; False comes back only if an error is
    ''' raised before that assignment. The tree is changed in place, and nothing is reported back
    ''' about which nodes were added.
    ''' </summary>
    Private Function PopulateServerNodes(ByRef theTreeview As System.Windows.Forms.TreeView, ByRef AlterNode As System.Windows.Forms.TreeNode, _
                                            ByRef Animate As Boolean, ByRef NodeCheckState As String, _
                                            Optional ByRef sMyDomain As String = "", Optional ByRef DontApplySettingsCheck As Boolean = True) As Boolean
        On Error GoTo Err_Handler
        Dim ARKInfo As Object = Nothing
        Dim NewNode As System.Windows.Forms.TreeNode
        Dim CN As Object = Nothing
        Dim rs As Object = Nothing
        Dim sComputerType As String
        Dim DC As System.Windows.Forms.TreeNode
        Dim sLocalDomainName As String
        Dim lcon, lrec As Object
        Dim bRet As Boolean
        Dim bTempConnectionOpened As Boolean
        Dim SQL As String

        ' In node mode the domain comes from the node's text and sMyDomain is ignored. Otherwise
        ' sMyDomain is used, even when a node is also passed.
        If DontApplySettingsCheck = True And Not AlterNode Is Nothing Then
            sLocalDomainName = AlterNode.Text
        Else
            sLocalDomainName = sMyDomain
        End If
        SQL = String.Empty
        lcon = Nothing
        lrec = Nothing
        bRet = False
        bTempConnectionOpened = False
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            SQL = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            SQL = "Select * from [MainDBtblServers]"
        End If
        PopulateServerNodes = True
        ' Apostrophes are doubled so a name such as O'Brien becomes O''Brien and stays inside the
        ' quoted literal. The second argument is the Access file path in MDB mode and the named
        ' store otherwise. Enumeration runs only when HasData returns False for this domain.
        If Not HasData(SQL & " where [Domain Name]='" & Replace(sLocalDomainName, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
            ARKInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            ARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ARKInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                ARKInfo.IsMDB = False
                ' The condition 1=2 never holds, so the recordset carries the table's columns with
                ' no rows; it is the object handed to ARKInfo as rsSQLConnct. If it cannot be
                ' opened, the function leaves here with True and nothing is enumerated.
                If GetSQLRecordSet(lcon, lrec, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then Exit Function
                ARKInfo.rsSQLConnct = lrec
            End If

            ARKInfo.GetComputersInDomain(sLocalDomainName, mGlob.CurrentPath("ARKMain.lst", True), 0)

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                ' ARKInfo has finished with the recordset by this point, so the temporary
                ' recordset and its connection are closed before the main read reopens the store.
                CloseRecordsetEx(lrec)
                CloseDBConnectionEx(lcon)
            End If
            ARKInfo = Nothing
        End If

        ' The table is reopened after any enumeration, so rows just written by ARKInfo are
        ' included. The read is forward-only and read-only, matching the single pass made by the
        ' loops below.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CN = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            OpenConnection(CN, mGlob.CurrentPath("ARKMain.lst", True))
            OpenRecordSet(rs, "Select * from tblServers where [Domain Name]='" & Replace(sLocalDomainName, "'", "''") & "'", CN, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(CN, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                mGlob.OpenRecordsetEx(CN, rs, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(sLocalDomainName, "'", "''") & "'")
            End If
        End If
        ' Node mode groups computers under AlterNode. The other mode, when no node is given,
        ' clears the whole tree first and lists computers at the top level without groups.
        If DontApplySettingsCheck = True And Not AlterNode Is Nothing Then
            ' In this branch AlterNode must already have at least one child, because the empty
            ' case rewrites FirstNode and the non-empty case removes Nodes(0).
            If rs.EOF Then
                AlterNode.FirstNode.Text = "No Servers/Workstations found"
                AlterNode.ImageKey = "domainerror"
                AlterNode.FirstNode.ImageKey = "computererror"
                AlterNode.FirstNode.SelectedImageKey = "computererror"
            Else
                ' The existing first child is removed before group nodes are added, so it is not
                ' left beside Domain Controllers or Servers/Workstations.
                AlterNode.Nodes(0).Remove()
                Do While Not rs.EOF
                    ' If the column holds DBNull, ToString gives an empty string, so the row falls
                    ' to the Servers/Workstations group.
                    sComputerType = rs("Server Type").value.ToString
                    If sComputerType = DC_KEY Then
                        If Not AlterNode Is Nothing Then
                            If Not AlterNode.Nodes.ContainsKey(DC_KEY) Then
                                DC = AlterNode.Nodes.Add(DC_KEY, DC_TEXT)
                                DC.Tag = DC_KEY
                            End If
                            ' Child keys join D, the domain text, a backslash and the host name.
                            ' Domain CORP with host FS01 gives DCORP\FS01, and a second row with
                            ' the same host in the same group is skipped.
                            If Not AlterNode.Nodes(DC_KEY).Nodes.ContainsKey("D" & AlterNode.Text & "\" & rs("Host Name").value) Then
                                ' NodeCheckState is used as both ImageKey and SelectedImageKey.
                                NewNode = AlterNode.Nodes(DC_KEY).Nodes.Add("D" & AlterNode.Text & "\" & rs("Host Name").value, rs("Host Name").value, NodeCheckState, NodeCheckState)
                                ' Checked is True only for the exact string "checked"; "Checked"
                                ' or "unchecked" leave the node unchecked.
                                NewNode.Checked = (NodeCheckState = "checked")
                                NewNode.Tag = "server"
                                If Not NewNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    ' A new node never has this child yet, so each grouped
                                    ' computer gets exactly one "Searching for shares" child
                                    ' tagged SHARE_TAG.
                                    NewNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    NewNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                ' Animate changes only the selected-state image. The normal image
                                ' still comes from NodeCheckState.
                                If Animate Then
                                    NewNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else

                            theTreeview.Nodes.Add("D" & sLocalDomainName & "\" & rs("Host Name").value, rs("Host Name").value, NodeCheckState, NodeCheckState).Tag = "server"
                        End If
                    Else
                        If Not AlterNode Is Nothing Then
                            If Not AlterNode.Nodes.ContainsKey(WK_KEY) Then
                                DC = AlterNode.Nodes.Add(WK_KEY, WK_TEXT)
                                DC.Tag = WK_KEY
                            End If
                            If Not AlterNode.Nodes(WK_KEY).Nodes.ContainsKey("D" & AlterNode.Text & "\" & rs("Host Name").value) Then
                                NewNode = AlterNode.Nodes(WK_KEY).Nodes.Add("D" & AlterNode.Text & "\" & rs("Host Name").value, rs("Host Name").value, NodeCheckState, NodeCheckState)
                                NewNode.Checked = (NodeCheckState = "checked")
                                NewNode.Tag = "server"
                                If Not NewNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    NewNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    NewNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If Animate Then
                                    NewNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else

                            theTreeview.Nodes.Add("D" & sLocalDomainName & "\" & rs("Host Name").value, rs("Host Name").value, NodeCheckState, NodeCheckState).Tag = "server"
                        End If
                    End If
                    rs.MoveNext()
                Loop
            End If
        Else
            ' Without a node every existing node is removed before results are shown. A node
            ' given stays in the tree, so the groups added under it below are seen.
            If AlterNode Is Nothing Then theTreeview.Nodes.Clear()
            ' This branch runs when no node is given or when DontApplySettingsCheck is False. In
            ' the second case, groups are added under a node that keeps its existing children.
            If rs.EOF Then
                ' With no rows, one root node with an empty key shows the message using the
                ' domainerror image.
                theTreeview.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do While Not rs.EOF
                    sComputerType = rs("Server Type").value.ToString
                    If sComputerType = DC_KEY Then
                        If Not AlterNode Is Nothing Then
                            If Not AlterNode.Nodes.ContainsKey(DC_KEY) Then
                                DC = AlterNode.Nodes.Add(DC_KEY, DC_TEXT)
                                DC.Tag = DC_KEY
                            End If
                            ' When a node is passed here, keys use AlterNode.Text while the query
                            ' used sMyDomain, so the two can name different domains.
                            If Not AlterNode.Nodes(DC_KEY).Nodes.ContainsKey("D" & AlterNode.Text & "\" & rs("Host Name").value) Then
                                NewNode = AlterNode.Nodes(DC_KEY).Nodes.Add("D" & AlterNode.Text & "\" & rs("Host Name").value, rs("Host Name").value, NodeCheckState, NodeCheckState)
                                NewNode.Tag = "server"
                                NewNode.Checked = (NodeCheckState = "checked")
                                If Not NewNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    NewNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    NewNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If Animate Then
                                    NewNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' Top-level nodes get only the server Tag and the NodeCheckState
                            ' images. They get no Checked value, no share child and no duplicate
                            ' check.
                            theTreeview.Nodes.Add("D" & sLocalDomainName & "\" & rs("Host Name").value, rs("Host Name").value, NodeCheckState, NodeCheckState).Tag = "server"
                        End If
                    Else
                        If Not AlterNode Is Nothing Then
                            If Not AlterNode.Nodes.ContainsKey(WK_KEY) Then
                                DC = AlterNode.Nodes.Add(WK_KEY, WK_TEXT)
                                DC.Tag = WK_KEY
                            End If
                            If Not AlterNode.Nodes(WK_KEY).Nodes.ContainsKey("D" & AlterNode.Text & "\" & rs("Host Name").value) Then
                                NewNode = AlterNode.Nodes(WK_KEY).Nodes.Add("D" & AlterNode.Text & "\" & rs("Host Name").value, rs("Host Name").value, NodeCheckState, NodeCheckState)
                                NewNode.Tag = "server"
                                NewNode.Checked = (NodeCheckState = "checked")
                                If Not NewNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    NewNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    NewNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If Animate Then
                                    NewNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' The same top-level form is used for non-DC rows, so both server
                            ' types appear in one flat list with no group nodes.
                            theTreeview.Nodes.Add("D" & sLocalDomainName & "\" & rs("Host Name").value, rs("Host Name").value, NodeCheckState, NodeCheckState).Tag = "server"
                        End If
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
' Reached after normal completion and by Resume from the error handler, so the connections are
' closed on both paths.
Cleanup:
        ' Any back-end value other than MDB takes the SQL close calls.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseRecordset(rs, True)
            CloseConnection(CN)
        Else
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(CN)
        End If

        Exit Function
Err_Handler:

        ' The error is written to the log with fixed module and routine names, and the function
        ' then continues at Cleanup instead of raising to the caller.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
        Resume Cleanup
    End Function

#End Region

End Module
End Namespace
