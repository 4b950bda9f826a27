' Builds tree nodes for the shares of chosen servers and re-runs share lookups on server nodes in
' a tree. LoadSharesForServers turns a list of "domain\server" names into a quoted IN list and
' queries tblShares in the Access or SQL Server back end. It resets colSharedFoldersInfo and
' passes each returned row to AddSharedFolderNode under RootNode. The two traverse methods walk a
' node subtree depth-first, and for each node tagged "scanserver" they call
' ProcessManualUserServerInput while updating MainForm's status text.
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Friend Class DomainTreeForm
    Inherits Form

    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As _
    String
        Dim strDomainName = String.Empty
        Try

            strDomainName = strFormattedName
            ' InStr gives the 1-based position of the backslash, or 0 when there is none, and any
            ' nonzero value counts as True here.
            If InStr(strDomainName, "\") Then
                ' A length of position minus one keeps only the characters before the backslash,
                ' so a leading backslash yields an empty string.
                strDomainName = Mid(strDomainName, 1, _
                InStr(strDomainName, "\") - 1)
            End If
            If blnRemoveFirstName Then
                strDomainName = strDomainName.Remove(0, 1)
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "GetDomianName")
        End Try
        Return strDomainName
    End Function

    Private Function LoadSharesForServers(ByVal VarList As List(Of String),
                                          ByVal RootNode As TreeNode, ByVal strBEFolderPath As String, ByVal strBETable As String, ByVal iOnlyShareSecurity As Boolean, ByVal ShowInheritedPermissions As Boolean) As Boolean

        Dim isSucessful As Boolean = False
        Dim blnShowDCShares As Boolean = False

        Dim connection, recordset As Object
        connection = Nothing
        recordset = Nothing

        Dim strServerName As String
        Dim strSQL = String.Empty
        Dim strDBDomain = String.Empty
        Dim strToken As String = String.Empty
        Try
            If Not VarList Is Nothing Then
                If VarList.Count > 0 Then
                    For Each strVarItem As String In VarList
                        strServerName = strVarItem
                        strDBDomain = strServerName
                        ' Keeps only the server part after the first backslash, so "CORP\FS01"
                        ' becomes "FS01" and is stored as "\\FS01" to match the ServerName column.
                        If InStr(strDBDomain, "\") Then
                            strDBDomain = Mid(strDBDomain, _
                                  InStr(strDBDomain, "\") + 1)
                        End If
                        ' Quote characters are stripped before the name is wrapped by
                        ' DatabaseHelper.Quotes and joined into the comma list.
                        strDBDomain = Replace(Replace(strDBDomain, "'", ""), """", "")
                        strToken &= DatabaseHelper.Quotes("\\" & strDBDomain) & ","
                    Next
                End If
            End If

            ' A null or empty list leaves the token empty, so no query runs, yet the function
            ' still returns True.
            If Len(strToken) <> 0 Then
                If strToken.EndsWith(",") Then
                    strToken = strToken.Remove(Len(strToken) - 1, 1)
                End If

                ' The shared-folder collection is reset only when there is at least one server to
                ' query, before either back end is read.
                colSharedFoldersInfo = New Collection

                If ADConnectionManager.BackEndDatabase = GetBackendType.Access Then
                    connection = CreateObject("ADODB.Connection")

                    If OpenConnection(connection, strBEFolderPath) = True Then

                        recordset = CreateObject("ADODB.Recordset")
                        strSQL = "Select * from [tblShares] where [ServerName] in (" & strToken & ")"
                        If OpenRecordSet(recordset, strSQL, connection, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockReadOnly) Then
                            Do While Not recordset.EOF
                                Call AddSharedFolderNode(recordset("DomainName").Value, recordset("ServerName").Value, recordset("Share Path").Value, RootNode, iOnlyShareSecurity, ShowInheritedPermissions)
                                recordset.MoveNext()
                            Loop
                            Call CloseRecordset(recordset, True)
                        End If

                        Call CloseConnection(connection)
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = GetBackendType.SQLServer Then
                    If OpenDBConnectionEx(connection, strBEFolderPath) = True Then
                        ' The SQL Server table name is strBETable joined to tblShares inside one
                        ' bracket pair, so "dbo." gives "[dbo.tblShares]". Any "]" in the prefix
                        ' is doubled to stay inside the brackets.
                        Dim strquery As String = "Select * from [" & Replace(strBETable, "]", "]]") & "tblShares] where [ServerName] in (" & strToken & ")"
                        If mGlob.OpenRecordsetEx(connection, recordset, strquery) Then
                            While Not recordset.EOF
                                Call AddSharedFolderNode(recordset("DomainName").Value, recordset("ServerName").Value, recordset("Share Path").Value, RootNode, iOnlyShareSecurity, ShowInheritedPermissions)
                                recordset.MoveNext()
                            End While

                            Call CloseRecordsetEx(recordset)
                        End If

                        Call CloseDBConnectionEx(connection)
                    End If

                End If

            End If

            ' This line is reached on any path without an exception, including a failed connection
            ' open or a back end that matches neither branch.
            isSucessful = True
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
            ' An ADO State of 0 means closed, so only objects left open by the failure are closed
            ' here.
            If recordset IsNot Nothing AndAlso recordset.State <> 0 Then recordset.Close()
            If connection IsNot Nothing AndAlso connection.State <> 0 Then connection.Close()
        End Try
        Return isSucessful
    End Function

    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)

        Dim NodeToTraverse As TreeNode
        Try
            If RootNode.Nodes.Count > 0 Then
                For Each NodeToTraverse In RootNode.Nodes
                    ' Tag is compared as text, so only nodes tagged exactly "scanserver" are
                    ' enumerated. Their children keyed "#SHARE#" and "#USER_NAME#" are removed
                    ' before the lookup runs.
                    If NodeToTraverse.Tag = "scanserver" Then
                        If NodeToTraverse.Nodes.ContainsKey("#SHARE#") Then
                            NodeToTraverse.Nodes("#SHARE#").Remove()
                        End If
                        If NodeToTraverse.Nodes.ContainsKey("#USER_NAME#") Then
                            NodeToTraverse.Nodes("#USER_NAME#").Remove()
                        End If

                        MainForm.msg.Text = "Searching shares inServers/Workstations '" & NodeToTraverse.Text & "' ..."
                        ' The lookup key joins the parent and node captions, so parent "CORP" and
                        ' node "FS01" give "CORP\FS01".
                        ProcessManualUserServerInput(NodeToTraverse.Parent.Text & "\" & NodeToTraverse.Text, False, NodeToTraverse, True)
                        ' Pumping messages lets the status label repaint and keeps the window
                        ' responsive between servers.
                        Application.DoEvents()
                        MainForm.msg.Text = ""
                    End If
                    ' The node's children are walked only after the node itself is processed, so
                    ' tagged nodes at any depth are reached.
                    For Each ChildNode As TreeNode In NodeToTraverse.Nodes
                        TraverseSubNodeAndEnumerateShares(ChildNode)
                    Next
                Next
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
        End Try

    End Sub
    ''' <summary>
    ''' Has no error handler of its own, so an exception anywhere in the recursion reaches the
    ''' caller's Catch and ends the whole walk.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)
        If SubNode.Tag = "scanserver" Then
            If SubNode.Nodes.ContainsKey("#SHARE#") Then
                SubNode.Nodes("#SHARE#").Remove()
            End If
            If SubNode.Nodes.ContainsKey("#USER_NAME#") Then
                SubNode.Nodes("#USER_NAME#").Remove()
            End If

            MainForm.msg.Text = "Searching shares inServers/Workstations '" & SubNode.Text & "' ..."
            ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, False, SubNode, True)
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If


        Dim NodeToTraverse As TreeNode
        If SubNode.Nodes.Count > 0 Then
            For Each NodeToTraverse In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(NodeToTraverse)
            Next
        End If

    End Sub


End Class
End Namespace
