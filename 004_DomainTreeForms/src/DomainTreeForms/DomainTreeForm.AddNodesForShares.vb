' Fills a Windows Forms tree with the servers recorded for one domain, read from a tblADServers
' table. AddNodesForShares picks the domain name, opens either the local ADO database or the
' per-machine named connection, runs one filtered query and walks the rows. Rows whose Server Type
' is "DC" go under a "Domain Controllers" group and all others under "Servers/Workstations". Each
' server node placed under a domain node gets a "Searching for shares" child keyed "#SHARE#". The
' recordset and connection are closed on both the normal and the error path, and errors are
' swallowed rather than raised to the caller.
Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' ABWithRoot together with a non-null ANodeDomain selects root mode, where servers are hung
    ''' under the existing domain node and its placeholder child is replaced; otherwise the whole
    ''' tree is cleared and refilled. AStr_SelPict serves as both image and selected image of each
    ''' server node, and ABWithSelectedPicture replaces the selected image with greencomputersel.
    ''' </summary>
    Shared Sub AddNodesForShares(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, _
ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim lConCat As New Object
        Dim lConn As Object = Nothing
        Dim lRSet As Object = Nothing
        Dim nodeX As System.Windows.Forms.TreeNode
        Dim nodeS As System.Windows.Forms.TreeNode
        Dim lOpenRS As Boolean
        Dim lOpenConn As Boolean
        ' Holds the domain used in the query filter and, when no domain node is given, in the node
        ' keys.
        Dim lDomainName As String = String.Empty
        lOpenConn = False
        lOpenRS = False
        Try
            ' In root mode the node's own text takes precedence over AStr_DomainName, so the
            ' filter matches whatever the domain node displays.
            If ABWithRoot = True And ANodeDomain Is Nothing = False Then
                lDomainName = ANodeDomain.Text
            Else
                lDomainName = AStr_DomainName
            End If
            ' BackEndDatabase MDB selects the local ARKMain.lst file opened through ADO; any
            ' other value uses the per-machine named connection. The recordset and close calls
            ' below must follow the same choice.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                lConn = CreateObject("ADODB.Connection")
                lRSet = CreateObject("ADODB.Recordset")
                Dim sMdbpath As String = "ARKMain.lst"
                lOpenConn = NTFSAuditorCommon.mGlob.OpenConnection(lConn, NTFSAuditorCommon.mGlob.CurrentPath(sMdbpath, True))
            Else
                lOpenConn = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(lConn, "NTFSSecurityAuditor-" + My.Computer.Name)
            End If
            ' When the connection does not open, nothing is read and the tree is left as it was,
            ' but the connection close below still runs.
            If lOpenConn = True Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' Single quotes are doubled so the name stays inside the SQL literal, e.g.
                    ' O'Neil becomes 'O''Neil'.
                    lOpenRS = NTFSAuditorCommon.mGlob.OpenRecordSet(lRSet, "Select distinct * from tblADServers where [Domain Name]='" & Replace(lDomainName, "'", "''") & "'", lConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly, NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
                Else
                    lOpenRS = NTFSAuditorCommon.mGlob.OpenRecordsetEx(lConn, lRSet, "Select distinct * from [MainDBtblADServers] where [Domain Name]='" & Replace(lDomainName, "'", "''") & "'")
                End If
                ' If the query does not open, the tree is not touched and only the close calls
                ' run.
                If lOpenRS = True Then
                    Dim nIdx As Short = 0
                    If ABWithRoot = True And ANodeDomain Is Nothing = False Then
                        ' Root mode expects the domain node to already hold a placeholder child.
                        ' On an empty result that child is relabelled and given error images, and
                        ' on a non-empty one it is removed before the groups are added. With no
                        ' child, FirstNode or Nodes.Item(0) fails, and the exception is swallowed
                        ' by the Catch below.
                        If lRSet.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ANodeDomain.Nodes.Item(0).Remove()
                            While Not lRSet.EOF
                                ' A DBNull Server Type turns into an empty string and, like any
                                ' value other than "DC", falls into the Servers/Workstations
                                ' group.
                                Select Case lRSet("Server Type").Value.ToString
                                    Case "DC"
                                        If ANodeDomain Is Nothing = False Then
                                            ' Group nodes are created on the first row of their
                                            ' kind and found again by key, so a domain with no
                                            ' controllers gets no DC group.
                                            If Not ANodeDomain.Nodes.ContainsKey("DC") Then
                                                nodeS = ANodeDomain.Nodes.Add("DC", "Domain Controllers")
                                                nodeS.Tag = "DC"
                                            End If
                                            ' Keys join "D", the domain text, a backslash and the
                                            ' host name; domain CORP with host SRV01 gives
                                            ' DCORP\SRV01. The ContainsKey check skips a host that
                                            ' appears again within the same group.
                                            If Not ANodeDomain Is Nothing And Not ANodeDomain.Nodes.Item("DC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRSet("Host Name").Value) Then
                                                nodeX = ANodeDomain.Nodes.Item("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & lRSet("Host Name").Value, lRSet("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                                nodeX.Tag = "server"
                                                If nodeX.Nodes.ContainsKey("#SHARE#") = False Then
                                                    ' The child is keyed, tagged and imaged with
                                                    ' #SHARE#, so it can be looked up by that key under
                                                    ' each server.
                                                    nodeX.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                    nodeX.Nodes.Item("#SHARE#").ImageKey = "#SHARE#"
                                                End If
                                                If ABWithSelectedPicture = True Then
                                                    nodeX.SelectedImageKey = "greencomputersel"
                                                End If
                                            End If
                                        Else
                                            ATree.Nodes.Add("D" & lDomainName & "\" & lRSet("Host Name").Value, lRSet("Host Name").Value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                        End If
                                    Case Else
                                        If ANodeDomain Is Nothing = False Then
                                            ' Same lazy creation as the DC group, keyed WKC.
                                            If Not ANodeDomain.Nodes.ContainsKey("WKC") Then
                                                nodeS = ANodeDomain.Nodes.Add("WKC", "Servers/Workstations")
                                                nodeS.Tag = "WKC"
                                            End If
                                            If ANodeDomain.Nodes.Item("WKC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRSet("Host Name").Value) = False Then
                                                nodeX = ANodeDomain.Nodes.Item("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & lRSet("Host Name").Value, lRSet("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                                nodeX.Tag = "server"
                                                If nodeX.Nodes.ContainsKey("#SHARE#") = False Then
                                                    nodeX.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                    nodeX.Nodes.Item("#SHARE#").ImageKey = "#SHARE#"
                                                End If
                                                If ABWithSelectedPicture = True Then
                                                    nodeX.SelectedImageKey = "greencomputersel"
                                                End If
                                            End If
                                        Else
                                            ATree.Nodes.Add("D" & lDomainName & "\" & lRSet("Host Name").Value, lRSet("Host Name").Value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                        End If
                                End Select
                                lRSet.MoveNext()
                            End While
                        End If
                    Else
                        ' Outside root mode every node is cleared first, so the tree's previous
                        ' contents are discarded even when the query returns nothing.
                        ATree.Nodes.Clear()
                        If lRSet.EOF Then
                            ' The empty-result marker has an empty key and uses domainerror as its
                            ' image.
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            While Not lRSet.EOF
                                Select Case lRSet("Server Type").Value.ToString
                                    Case "DC"
                                        ' When a domain node is still supplied here, rows go into
                                        ' its DC and WKC groups as in root mode, even though the
                                        ' tree itself was just cleared.
                                        If ANodeDomain Is Nothing = False Then
                                            If ANodeDomain.Nodes.ContainsKey("DC") = False Then
                                                nodeS = ANodeDomain.Nodes.Add("DC", "Domain Controllers")
                                                nodeS.Tag = "DC"
                                            End If
                                            If ANodeDomain.Nodes.Item("DC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRSet("Host Name").Value) = False Then
                                                nodeX = ANodeDomain.Nodes.Item("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & lRSet("Host Name").Value, lRSet("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                                nodeX.Tag = "server"
                                                If nodeX.Nodes.ContainsKey("#SHARE#") = False Then
                                                    nodeX.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                    nodeX.Nodes.Item("#SHARE#").ImageKey = "#SHARE#"
                                                End If
                                                If ABWithSelectedPicture = True Then
                                                    nodeX.SelectedImageKey = "greencomputersel"
                                                End If
                                            End If
                                        Else
                                            ' With no domain node, each server becomes a top-level
                                            ' node tagged server and keyed from lDomainName, with
                                            ' no share placeholder and no greencomputersel
                                            ' selected image.
                                            ATree.Nodes.Add("D" & lDomainName & "\" & lRSet("Host Name").Value, lRSet("Host Name").Value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                        End If
                                    Case Else
                                        If ANodeDomain Is Nothing = False Then
                                            If ANodeDomain.Nodes.ContainsKey("WKC") = False Then
                                                nodeS = ANodeDomain.Nodes.Add("WKC", "Servers/Workstations")
                                                nodeS.Tag = "WKC"
                                            End If
                                            If ANodeDomain.Nodes.Item("WKC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRSet("Host Name").Value) = False Then
                                                nodeX = ANodeDomain.Nodes.Item("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & lRSet("Host Name").Value, lRSet("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                                nodeX.Tag = "server"
                                                If nodeX.Nodes.ContainsKey("#SHARE#") = False Then
                                                    nodeX.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                    nodeX.Nodes.Item("#SHARE#").ImageKey = "#SHARE#"
                                                End If
                                                If ABWithSelectedPicture = True Then
                                                    nodeX.SelectedImageKey = "greencomputersel"
                                                End If
                                            End If
                                        Else
                                            ' Non-DC rows take the same flat form as domain
                                            ' controllers, so the two kinds are not separated in
                                            ' this layout.
                                            ATree.Nodes.Add("D" & lDomainName & "\" & lRSet("Host Name").Value, lRSet("Host Name").Value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                        End If
                                End Select
                                lRSet.MoveNext()
                            End While
                        End If
                    End If
                End If
                ' The recordset is closed whenever the connection opened, even if the query did
                ' not, using the close routine that matches the back end.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(lRSet, True)
                Else
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(lRSet)
                End If
            End If
            ' Runs whether or not the open succeeded, with the close routine matching the back end
            ' chosen above.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(lConn)
            Else
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(lConn)
            End If
            Exit Sub
        Catch exc As Exception
            Try
                ' The recordset is closed only if it had opened, and the connection only if it was
                ' created. The empty inner Catch absorbs errors from closing, so the reference
                ' clearing below always runs.
                If lOpenRS = True Then
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseRecordset(lRSet, True)
                    Else
                        NTFSAuditorCommon.mGlob.CloseRecordsetEx(lRSet)
                    End If
                End If
                If lConn Is Nothing = False Then
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        NTFSAuditorCommon.mGlob.CloseConnection(lConn)
                    Else
                        NTFSAuditorCommon.mGlob.CloseDBConnectionEx(lConn)
                    End If
                End If
            Catch
            End Try
            ' Drops the local references to the ADO objects once closing has been attempted.
            If lConn Is Nothing = False Then
                lConn = Nothing
            End If
            If lRSet Is Nothing = False Then
                lRSet = Nothing
            End If
        End Try
    End Sub
End Class
End Namespace
