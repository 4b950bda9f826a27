Imports NTFSAuditorCommon

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the tree with the hosts of one domain, read from the MDB or SQL cache selected by
    ''' ADConnectionManager.BackEndDatabase. If the cache has no rows for the domain, it runs
    ''' discovery first and then reads the stored rows. The return value is set to True before the
    ''' cache check and is set to False only when a runtime error occurs.
    ''' </summary>
    Private Function PopulateDomainNodes(ByRef tvTreeViewP As System.Windows.Forms.TreeView, ByRef tndNode As System.Windows.Forms.TreeNode, ByRef blnLoadIcons As Boolean, ByRef strStatus As String, Optional ByRef strDomainNameP As String = "", Optional ByRef blnForceLoad As Boolean = True) As Boolean

        ' Any runtime error jumps to Error_, which logs it and resumes at ExitHere, so the
        ' connections are still closed.
        On Error GoTo Error_

        Dim strDomainName As String

        'sets the domain name if the node is available
        If blnForceLoad = True And Not tndNode Is Nothing Then
            ' When loading under an existing domain node, the node's text is the domain name and
            ' overrides strDomainNameP.
            strDomainName = tndNode.Text
        Else
            strDomainName = strDomainNameP
        End If

        Dim strSQL As String = String.Empty
        Dim conDiscovery As Object = Nothing
        Dim rsDiscovery As Object = Nothing

        Dim nodHost As System.Windows.Forms.TreeNode

        Dim rsDomainServers As Object
        Dim conServerCache As Object

        Dim blnLoadFromSQL As Boolean = False
        Dim blnIsServerAD As Boolean = False


        'get all servers in the specified domain
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            'use MDB as source
            strSQL = "Select * from [tblServers]"

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            'use SQL as source
            strSQL = "Select * from [MainDBtblServers]"
        End If


        Dim strServerType As String


        'Load items from SQL/MDB cache

        PopulateDomainNodes = True

        ' Single quotes are doubled so a domain name containing ' stays inside the SQL literal.
        ' The data source is the ARKMain.lst file for MDB, or the per-machine SQL name for SQL.
        If HasData(strSQL & " where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) = False Then
            Dim Ark As Object
            ' Late-bound COM object. If it is not registered, CreateObject raises an error and the
            ' handler takes over.
            Ark = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            Ark.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Ark.IsMDB = True

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' In SQL mode the discovery DLL writes through a recordset we open. The "where
                ' 1=2" query returns no rows and only supplies an open recordset with the table's
                ' columns.
                Ark.IsMDB = False

                'create SQL connection
                If GetSQLRecordSet(conDiscovery, rsDiscovery, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then Exit Function

                'pas SQL con object to the dll
                Ark.rsSQLConnct = rsDiscovery
            End If

            'get servers in the domain and file them
            Call Ark.GetComputersInDomain(strDomainName, CurrentPath("ARKMain.lst", True), 0)

            ' The discovery connection was only opened in SQL mode, so it is only closed there.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Call CloseRecordsetEx(rsDiscovery)
                Call CloseDBConnectionEx(conDiscovery)
            End If


            ' Releases the COM object before the cache is read back.
            Ark = Nothing
        End If


        'creates connection to file storage with retrived domain
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            conServerCache = CreateObject("ADODB.Connection")
            rsDomainServers = CreateObject("ADODB.Recordset")

            'if MDB as source
            OpenConnection(conServerCache, CurrentPath("ARKMain.lst", True))

            ' Forward-only and read-only, because the rows are read in a single pass below.
            OpenRecordSet(rsDomainServers, "Select * from tblServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", conServerCache, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            'if SQL as source
            If OpenDBConnectionEx(conServerCache, "NTFSSecurityAuditor-" & My.Computer.Name) = True Then
                OpenRecordsetEx(conServerCache, rsDomainServers, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")
            End If
        End If


        ' There are two modes. With blnForceLoad and a node, hosts are added under that domain
        ' node, grouped into DC and WKC branches. Otherwise the whole tree is cleared and rebuilt.
        If (blnForceLoad = True) And Not (tndNode Is Nothing) Then

            'fills from storage info to a tree view obejct
            If rsDomainServers.EOF Then
                'empty
                tndNode.FirstNode.Text = "No Servers/Workstations found"
                ' Requires tndNode to already have a first child (the placeholder), which is
                ' reused to show the empty message.
                tndNode.ImageKey = "domainerror"
                tndNode.FirstNode.ImageKey = "computererror"
                tndNode.FirstNode.SelectedImageKey = "computererror"
            Else
                'remove last item
                tndNode.Nodes(0).Remove()
                'fill
                Do While Not rsDomainServers.EOF
                    ' The match on "DC" is exact and case-sensitive. Any other type, including an
                    ' empty one, goes under Servers/Workstations.
                    strServerType = rsDomainServers("Server Type").value.ToString
                    'determines if it's a DC or WS
                    If strServerType = "DC" Then 'all other type of servers as WS servers

                        'add a lable for the domain servers.
                        If tndNode IsNot Nothing Then

                            ' Group labels are created on the first row of their type, so a domain
                            ' with no DCs gets no Domain Controllers branch.
                            If Not tndNode.Nodes.ContainsKey("DC") Then
                                Dim nodControlerlabel As System.Windows.Forms.TreeNode
                                nodControlerlabel = tndNode.Nodes.Add("DC", "Domain Controllers")
                                nodControlerlabel.Tag = "DC"
                            End If

                            'adding if not exists in collection
                            If Not tndNode.Nodes("DC").Nodes.ContainsKey("D" & tndNode.Text & "\" & rsDomainServers("Host Name").value) Then
                                ' The key is "D" & domain & "\" & host. For example, domain
                                ' EXAMPLE and host SRV01 give DEXAMPLE\SRV01. The ContainsKey
                                ' check above keeps repeated rows, or a reload, from adding the
                                ' same host twice. strStatus is used as both the image key and the
                                ' selected image key.
                                nodHost = tndNode.Nodes("DC").Nodes.Add("D" & tndNode.Text & "\" & rsDomainServers("Host Name").value, rsDomainServers("Host Name").value, strStatus, strStatus)

                                'determines if the item is checked in the listview object
                                nodHost.Checked = (strStatus = "checked")

                                nodHost.Tag = "server"

                                ' The #SHARE# child gives the host node an expand arrow before its
                                ' shares are known. It is added only once.
                                If nodHost.Nodes.ContainsKey("#SHARE#") Then
                                Else
                                    nodHost.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    nodHost.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If

                                'do we load the icons or not
                                If blnLoadIcons = True Then
                                    ' Only the selected image changes. The unselected image stays
                                    ' strStatus.
                                    nodHost.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            tvTreeViewP.Nodes.Add("D" & strDomainName & "\" & rsDomainServers("Host Name").value, rsDomainServers("Host Name").value, strStatus, strStatus).Tag = "server"
                        End If
                    Else
                        'if other then DC
                        If tndNode IsNot Nothing Then

                            'adds a branch if it does not coincided with a tag
                            If Not tndNode.Nodes.ContainsKey("WKC") Then
                                Dim nodServerlabel As System.Windows.Forms.TreeNode
                                nodServerlabel = tndNode.Nodes.Add("WKC", "Servers/Workstations")
                                nodServerlabel.Tag = "WKC"
                            End If

                            'adds the node, fill with text from recordset entry
                            If Not tndNode.Nodes("WKC").Nodes.ContainsKey("D" & tndNode.Text & "\" & rsDomainServers("Host Name").value) Then
                                nodHost = tndNode.Nodes("WKC").Nodes.Add("D" & tndNode.Text & "\" & rsDomainServers("Host Name").value, rsDomainServers("Host Name").value, strStatus, strStatus)
                                'determines if the item is checked in the listview object
                                nodHost.Checked = (strStatus = "checked")

                                nodHost.Tag = "server"

                                If nodHost.Nodes.ContainsKey("#SHARE#") Then
                                Else
                                    nodHost.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    nodHost.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If

                                'do we load the icons or not
                                If blnLoadIcons = True Then
                                    nodHost.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            tvTreeViewP.Nodes.Add("D" & strDomainName & "\" & rsDomainServers("Host Name").value, rsDomainServers("Host Name").value, strStatus, strStatus).Tag = "server"
                        End If
                    End If

                    rsDomainServers.MoveNext()
                Loop
            End If
        Else

            ' Rebuild mode: every existing node is removed before the rows are added.
            tvTreeViewP.Nodes.Clear()


            'fills from storage info to a tree view obejct
            If rsDomainServers.EOF Then
                'empty
                tvTreeViewP.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                'fill
                Do While Not rsDomainServers.EOF
                    strServerType = rsDomainServers("Server Type").value.ToString
                    'determines if it's a DC or WS
                    If strServerType = "DC" Then 'all other type of servers as WS servers

                        'add a lable for the domain servers.
                        If tndNode IsNot Nothing Then

                            If Not tndNode.Nodes.ContainsKey("DC") Then
                                Dim nodControlerlabel As System.Windows.Forms.TreeNode
                                nodControlerlabel = tndNode.Nodes.Add("DC", "Domain Controllers")
                                nodControlerlabel.Tag = "DC"
                            End If

                            'adding if not exists in collection
                            If Not tndNode.Nodes("DC").Nodes.ContainsKey("D" & tndNode.Text & "\" & rsDomainServers("Host Name").value) Then
                                nodHost = tndNode.Nodes("DC").Nodes.Add("D" & tndNode.Text & "\" & rsDomainServers("Host Name").value, rsDomainServers("Host Name").value, strStatus, strStatus)
                                nodHost.Tag = "server"

                                'determines if the item is checked in the listview object
                                nodHost.Checked = (strStatus = "checked")

                                If nodHost.Nodes.ContainsKey("#SHARE#") Then
                                Else
                                    nodHost.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    nodHost.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If

                                'do we load the icons or not
                                If blnLoadIcons = True Then
                                    nodHost.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' With no parent node, hosts go at the top level without DC/WKC
                            ' grouping. The key uses strDomainName.
                            tvTreeViewP.Nodes.Add("D" & strDomainName & "\" & rsDomainServers("Host Name").value, rsDomainServers("Host Name").value, strStatus, strStatus).Tag = "server"
                        End If
                    Else
                        'if other then DC
                        If tndNode IsNot Nothing Then

                            'adds a branch if it does not coincided with a tag
                            If Not tndNode.Nodes.ContainsKey("WKC") Then
                                Dim nodServerlabel As System.Windows.Forms.TreeNode
                                nodServerlabel = tndNode.Nodes.Add("WKC", "Servers/Workstations")
                                nodServerlabel.Tag = "WKC"
                            End If

                            'adds the node, fill with text from recordset entry
                            If Not tndNode.Nodes("WKC").Nodes.ContainsKey("D" & tndNode.Text & "\" & rsDomainServers("Host Name").value) Then
                                nodHost = tndNode.Nodes("WKC").Nodes.Add("D" & tndNode.Text & "\" & rsDomainServers("Host Name").value, rsDomainServers("Host Name").value, strStatus, strStatus)

                                nodHost.Tag = "server"

                                'determines if the item is checked in the listview object
                                nodHost.Checked = (strStatus = "checked")

                                If nodHost.Nodes.ContainsKey("#SHARE#") Then
                                Else
                                    nodHost.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    nodHost.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If

                                'do we load the icons or not
                                If blnLoadIcons = True Then
                                    nodHost.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            tvTreeViewP.Nodes.Add("D" & strDomainName & "\" & rsDomainServers("Host Name").value, rsDomainServers("Host Name").value, strStatus, strStatus).Tag = "server"
                        End If
                    End If
                    rsDomainServers.MoveNext()
                Loop
            End If

        End If

' Reached both after normal completion and after an error.
ExitHere:

        'Close the connection
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            Call CloseRecordset(rsDomainServers, True)
            Call CloseConnection(conServerCache)

        Else

            Call CloseRecordsetEx(rsDomainServers)
            Call CloseDBConnectionEx(conServerCache)

            Call CloseRecordsetEx(rsDiscovery)
            Call CloseDBConnectionEx(conDiscovery)

        End If

        Exit Function

Error_:
        ' After logging, execution resumes at ExitHere so the recordset and connection are closed.
        Call WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
        PopulateDomainNodes = False
        Resume ExitHere

    End Function

End Class
End Namespace
