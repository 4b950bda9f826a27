' Fills a WinForms TreeView with the servers and workstations stored for one domain. The rows come
' either from an MDB database through late-bound ADODB objects or from the other back end through
' the Ex helpers. ADConnectionManager.BackEndDatabase picks the open, query and close helpers at
' each stage, so each connection and recordset is released by the helper that matches the one that
' opened it. Rows whose Server Type equals DC_KEY go under a DC_KEY group node, and all other rows
' go under a WK_KEY group node. Without a domain node, hosts are added flat at the tree's top
' level.
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' Fills the tree with the servers stored for one domain. When ABWithRoot is set and
    ''' ANodeDomain is given, rows are grouped under DC_KEY and WK_KEY headings below the domain
    ''' node. Otherwise the whole tree is cleared first when no node is given. Any exception is
    ''' caught and swallowed, so nodes added before a failure remain in the tree.
    ''' </summary>
    Public Sub AddNodesForUSERS(ByRef ATree As TreeView, _
                                ByRef ANodeDomain As TreeNode, _
                                ByRef ABWithSelectedPicture As Boolean, _
                                ByRef AStr_SelPict As String, _
                                Optional ByRef AStr_DomainName As String = "", _
                                Optional ByRef ABWithRoot As Boolean = True)

        Dim oCn, oRs As Object
        Dim oNode_DC_WK As TreeNode
        Dim oNode As TreeNode
        Dim oCn_exch As Object = New Object
        Dim iMaxSession As Short
        Dim strServerType As String
        Dim bResult As Boolean
        Dim bRes As Boolean
        Dim strDomainName As String = String.Empty

        ' Both start as Nothing so the catch block can tell which objects were created; on the
        ' non-MDB path the Ex helpers fill them ByRef.
        oCn = Nothing
        oRs = Nothing
        bResult = False
        bRes = False
        Try
            ' The domain name is taken from the node's text only when a root node is being filled;
            ' otherwise the caller's AStr_DomainName is used for the query and for top-level keys.
            If ABWithRoot And Not (ANodeDomain Is Nothing) Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                oCn = CreateObject("ADODB.Connection")
                oRs = CreateObject("ADODB.Recordset")
                ' On the MDB path the connection and recordset are created first, and
                ' OpenConnection receives the path that mGlob.CurrentPath returns for ARKMain.lst.
                bResult = OpenConnection(oCn, mGlob.CurrentPath("ARKMain.lst", True))
            Else

                bResult = OpenDBConnectionEx(oCn, "NTFSSecurityAuditor-" & My.Computer.Name)

            End If

            If bResult Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' Single quotes in the domain name are doubled before it is placed in the SQL
                    ' text, so CORP'X is sent as CORP''X; the MDB table is tblADServers, while the
                    ' other back end reads MainDBtblADServers.
                    bRes = OpenRecordSet(oRs, "Select distinct " & _
                                         "* " & _
                                         "from tblADServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", _
                                         oCn, _
                                         NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, _
                                         NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bRes = mGlob.OpenRecordsetEx(oCn, oRs, "Select distinct " & _
                                         "* " & _
                                         "from [MainDBtblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")

                End If

                If bRes Then

                    iMaxSession = 0
                    If ABWithRoot And Not (ANodeDomain Is Nothing) Then
                        ' An empty result reuses the domain node's first child as the message node
                        ' and switches both nodes to error images. The node must already hold a
                        ' child, or FirstNode is Nothing and the resulting exception ends in the
                        ' catch block.
                        If oRs.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' With rows present, that first child is removed before grouping, so
                            ' the placeholder does not sit beside the DC_KEY and WK_KEY group
                            ' nodes.
                            ANodeDomain.Nodes.Item(0).Remove()
                            Do While Not oRs.EOF
                                ' Server Type is compared as text, and any value other than DC_KEY
                                ' falls into the WK_KEY group.
                                strServerType = oRs("Server Type").value.ToString

                                If (strServerType = DC_KEY) Then
                                    If Not (ANodeDomain Is Nothing) Then
                                        ' The group node is created once, on the first matching
                                        ' row, with its Tag equal to its key; later rows find it
                                        ' again through Nodes.Item(DC_KEY).
                                        If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                            oNode_DC_WK = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            oNode_DC_WK.Tag = DC_KEY
                                        End If
                                        ' Host keys join "D", the domain node's text, a backslash
                                        ' and the host name, so domain CORP and host SRV1 give
                                        ' DCORP\SRV1; a later row with the same key in the same
                                        ' group adds nothing.
                                        If Not (ANodeDomain Is Nothing) And Not (ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & oRs("Host Name").value)) Then
                                            oNode = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & oRs("Host Name").value, _
                                                                                      oRs("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            oNode.Tag = "server"
                                            ' Each new host gets one USER_TAG child carrying a
                                            ' searching message, so the host node can be expanded.
                                            oNode.Nodes.Add(USER_TAG, "Searching for users").Tag = USER_TAG
                                            oNode.Nodes(USER_TAG).ImageKey = USER_TAG
                                            ' The selected image passed in AStr_SelPict is
                                            ' replaced with greencomputersel only when
                                            ' ABWithSelectedPicture is set.
                                            If ABWithSelectedPicture Then
                                                oNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & strDomainName & "\" & oRs("Host Name").value, _
                                            oRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"

                                    End If
                                Else
                                    ' Each non-DC row follows the same steps under the WK_KEY
                                    ' group, which is created on first use.
                                    If Not (ANodeDomain Is Nothing) Then
                                        If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                            oNode_DC_WK = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                            oNode_DC_WK.Tag = WK_KEY
                                        End If
                                        If Not ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & oRs("Host Name").value) Then
                                            oNode = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & oRs("Host Name").value, _
                                                                                      oRs("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            oNode.Tag = "server"
                                            oNode.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                            oNode.Nodes(USER_TAG).ImageKey = USER_TAG
                                            If ABWithSelectedPicture Then
                                                oNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & strDomainName & "\" & oRs("Host Name").value, _
                                            oRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                End If

                                ' The loop must advance the forward-only recordset itself, or EOF
                                ' is never reached and the loop does not end.
                                oRs.MoveNext()
                            Loop
                        End If
                    Else
                        ' Without a domain node this clears every node in the tree, not just this domain's.
                        ' A domain node given stays, so the groups added under it are seen.
                        If ANodeDomain Is Nothing Then ATree.Nodes.Clear()

                        ' Here an empty result becomes a new top-level node with the domainerror
                        ' image instead of reusing a child, since this path assumes no placeholder
                        ' child exists.
                        If oRs.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            Do While Not oRs.EOF
                                strServerType = oRs("Server Type").value.ToString

                                If (strServerType = DC_KEY) Then
                                    ' With a domain node but ABWithRoot False, hosts are grouped
                                    ' under it as above without removing any child first; with no
                                    ' domain node, each host is added at the top level using
                                    ' strDomainName in its key.
                                    If Not (ANodeDomain Is Nothing) Then
                                        If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                            oNode_DC_WK = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            oNode_DC_WK.Tag = DC_KEY
                                        End If
                                        If Not ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & oRs("Host Name").value) Then
                                            oNode = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & oRs("Host Name").value, _
                                                                                      oRs("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            oNode.Tag = "server"
                                            oNode.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                            If ABWithSelectedPicture Then
                                                oNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & strDomainName & "\" & oRs("Host Name").value, _
                                            oRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"

                                    End If
                                Else
                                    If Not (ANodeDomain Is Nothing) Then
                                        If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                            oNode_DC_WK = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                            oNode_DC_WK.Tag = WK_KEY
                                        End If
                                        If Not ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & oRs("Host Name").value) Then
                                            oNode = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & oRs("Host Name").value, _
                                                                                      oRs("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            oNode.Tag = "server"
                                            oNode.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                            oNode.Nodes(USER_TAG).ImageKey = USER_TAG
                                            If ABWithSelectedPicture Then
                                                oNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ' Top-level host nodes get only the server Tag: no
                                        ' placeholder child and no greencomputersel override.
                                        ATree.Nodes.Add("D" & strDomainName & "\" & oRs("Host Name").value, _
                                            oRs("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                End If
                                oRs.MoveNext()
                            Loop
                        End If

                    End If
                End If

                ' The recordset is closed whenever the connection opened, even if the query
                ' failed, using the helper that matches the back end.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(oRs)
                Else
                    CloseRecordsetEx(oRs)
                End If
            End If

            ' The connection close runs whether or not opening it succeeded, again chosen by back
            ' end.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(oCn)
            Else
                CloseDBConnectionEx(oCn)
            End If

        Catch ex As Exception
            ' On any exception, each object that was created is closed; the inner Try swallows
            ' errors raised while closing, so a failure there is not raised to the caller either.
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    If Not oRs Is Nothing Then CloseRecordset(oRs)
                    If Not oCn Is Nothing Then CloseConnection(oCn)
                Else
                    If Not oRs Is Nothing Then CloseRecordsetEx(oRs)
                    If Not oCn Is Nothing Then CloseDBConnectionEx(oCn)
                End If
            Catch
            End Try
            ' The references are then dropped so this method no longer holds the late-bound
            ' objects.
            If Not oCn Is Nothing Then
                oCn = Nothing
            End If
            If Not oRs Is Nothing Then
                oRs = Nothing
            End If
        Finally

        End Try
    End Sub

End Module
End Namespace
