' Fills a domain's branch of the scanner tree with the computers stored for that domain in the
' back-end database. When the database holds none yet, it first asks the
' NTFSSecurityAuditorSupport.ARKInfo COM object to discover and record them.
' PopulateDomainComputers reads from either the Access file or the SQL Server database, as chosen
' by ADConnectionManager.BackEndDatabase. It groups the rows under domain-controller and
' workstation nodes, and each computer gets a placeholder child for later share discovery.
' ListItemPresent is a separate keyed lookup that tells whether a list view already holds an
' account.
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob

Namespace NTFSAuditorDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the tree was filled, or when the domain simply has no computers. It
    ''' returns False when an error reaches ErrHand. When bTreeView is True and objParent is given,
    ''' objParent is expected to already have a placeholder first child, which is either reused for
    ''' the empty message or removed. Otherwise the whole tree view is cleared and refilled.
    ''' </summary>
    Private Function PopulateDomainComputers(ByRef objTreeView As System.Windows.Forms.TreeView, ByRef objParent As System.Windows.Forms.TreeNode, ByRef bSelectNewComputers As Boolean, ByRef strComputerChecked As String, Optional ByRef strParentText As String = "", Optional ByRef bTreeView As Boolean = True) As Boolean
        On Error GoTo ErrHand

        Dim objServerConnection As Object = Nothing
        Dim objServerRecordSet As Object = Nothing
        Dim NewObjNode As System.Windows.Forms.TreeNode
        Dim nodeDomain As System.Windows.Forms.TreeNode
        Dim strDCStatus As String
        Dim strDomain As String
        Dim strSelect As String
        Dim objDBConnection As Object
        Dim objRecordSet As Object
        Dim bReturn As Boolean
        Dim bIsDomainController As Boolean

        ' The domain name comes from the parent node's text in tree mode, and from strParentText
        ' in every other case.
        If bTreeView And Not objParent Is Nothing Then
            strDomain = objParent.Text
        Else
            strDomain = strParentText
        End If

        ' If the back end is neither MDB nor SQL, strSelect stays empty and the HasData query
        ' below is built from only the where clause.
        strSelect = ""
        objDBConnection = Nothing
        objRecordSet = Nothing
        bReturn = False
        bIsDomainController = False

        ' The MDB back end is the Access file ARKMain.lst. The SQL back end is the SQL Server
        ' database named "NTFSSecurityAuditor-" plus this machine's name.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSelect = "Select * from [tblServers]"
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSelect = "Select * from [MainDBtblServers]"
            End If
        End If

        ' Once this is set, the function returns True unless a later step raises an error, in
        ' which case the error handler resets it to False.
        PopulateDomainComputers = True

        ' Single quotes are doubled so the domain name stays a valid SQL literal, for example
        ' O'Brien becomes O''Brien. Discovery runs only when no row for this domain exists, so
        ' later calls for the same domain reuse the stored rows.
        If Not HasData(strSelect & " where [Domain Name]='" & Replace(strDomain, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
            Dim objArkInfo As Object

            ' Late-bound COM object, so member names such as GetComputersInDomain and rsSQLConnct
            ' are resolved only at run time.
            objArkInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            objArkInfo.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objArkInfo.IsMDB = True
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    objArkInfo.IsMDB = False
                    ' The condition 1=2 matches no row, so this opens an empty recordset over
                    ' MainDBtblServers, which is handed to the component through rsSQLConnct. If
                    ' the open fails, the function exits at once without running CleanUp.
                    If Not GetSQLRecordSet(objDBConnection, objRecordSet, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then
                        Exit Function
                    Else
                        objArkInfo.rsSQLConnct = objRecordSet
                    End If
                End If
            End If

            ' The Access file path is passed on both back ends. The component is told which store
            ' to use through IsMDB.
            objArkInfo.GetComputersInDomain(strDomain, CurrentPath("ARKMain.lst", True), 0)

            ' The discovery recordset and connection are released before the rows are read back.
            ' They are then set to Nothing so that CleanUp does not close them a second time.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Call CloseRecordsetEx(objRecordSet)
                Call CloseDBConnectionEx(objDBConnection)
                objRecordSet = Nothing
                objDBConnection = Nothing
            End If

            objArkInfo = Nothing
        End If

        ' The rows are re-read here in both cases, so freshly discovered computers and previously
        ' stored ones take the same path. In MDB mode the recordset is forward-only, read-only and
        ' client-side.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objServerConnection = CreateObject("ADODB.Connection")
            objServerRecordSet = CreateObject("ADODB.Recordset")

            Call OpenConnection(objServerConnection, CurrentPath("ARKMain.lst", True))
            Call OpenRecordSet(objServerRecordSet, "Select * from tblServers where [Domain Name]='" & Replace(strDomain, "'", "''") & "'", objServerConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' If the SQL connection cannot be opened, objServerRecordSet stays Nothing.
                ' Reading EOF below then raises an error, which ErrHand turns into a False result.
                If OpenDBConnectionEx(objServerConnection, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                    Call OpenRecordsetEx(objServerConnection, objServerRecordSet, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strDomain, "'", "''") & "'")
                End If
            End If
        End If

        If bTreeView And Not (objParent Is Nothing) Then
            If objServerRecordSet.EOF Then
                ' The parent's existing placeholder child is turned into the empty-domain message,
                ' and both it and the domain node switch to error images.
                objParent.FirstNode.Text = "No Servers/Workstations found"
                objParent.ImageKey = "domainerror"
                objParent.FirstNode.ImageKey = "computererror"
                objParent.FirstNode.SelectedImageKey = "computererror"
            Else
                ' Removes the placeholder child before real computers are added beneath the
                ' parent.
                objParent.Nodes(0).Remove()
                While Not (objServerRecordSet.EOF)
                    strDCStatus = objServerRecordSet("Server Type").value.ToString
                    ' Rows whose Server Type text equals DC_KEY go under the DC_KEY group node.
                    ' Every other value goes under the WK_KEY group. Each group node is created
                    ' the first time it is needed.
                    If strDCStatus = DC_KEY Then
                        If Not objParent Is Nothing Then
                            If Not objParent.Nodes.ContainsKey(DC_KEY) Then
                                nodeDomain = objParent.Nodes.Add(DC_KEY, DC_TEXT) : nodeDomain.Tag = DC_KEY
                            End If
                            ' Node keys take the form "D" + domain + "\" + host, so host FS01 in
                            ' domain CORP gets the key DCORP\FS01. The ContainsKey check means a
                            ' repeated call does not add the same computer twice.
                            If Not objParent.Nodes(DC_KEY).Nodes.ContainsKey("D" & objParent.Text & "\" & objServerRecordSet("Host Name").value) Then
                                ' strComputerChecked is used as both the image key and the
                                ' selected image key. The node is ticked only when that value is
                                ' exactly "checked".
                                NewObjNode = objParent.Nodes(DC_KEY).Nodes.Add("D" & objParent.Text & "\" & objServerRecordSet("Host Name").value, objServerRecordSet("Host Name").value, strComputerChecked, strComputerChecked)
                                NewObjNode.Checked = (strComputerChecked = "checked")
                                NewObjNode.Tag = "server"
                                If Not NewObjNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    ' Each computer gets a "Searching for shares" child keyed
                                    ' SHARE_TAG, which gives the node an expand marker before any
                                    ' shares are known.
                                    NewObjNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    NewObjNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                ' When bSelectNewComputers is set, newly added computers show the
                                ' "greencomputersel" image while selected.
                                If bSelectNewComputers Then NewObjNode.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            objTreeView.Nodes.Add("D" & strDomain & "\" & objServerRecordSet("Host Name").value, objServerRecordSet("Host Name").value, strComputerChecked, strComputerChecked).Tag = "server"
                        End If
                    Else
                        If Not objParent Is Nothing Then
                            If Not objParent.Nodes.ContainsKey(WK_KEY) Then
                                nodeDomain = objParent.Nodes.Add(WK_KEY, WK_TEXT) : nodeDomain.Tag = WK_KEY
                            End If
                            If Not objParent.Nodes(WK_KEY).Nodes.ContainsKey("D" & objParent.Text & "\" & objServerRecordSet("Host Name").value) Then
                                NewObjNode = objParent.Nodes(WK_KEY).Nodes.Add("D" & objParent.Text & "\" & objServerRecordSet("Host Name").value, objServerRecordSet("Host Name").value, strComputerChecked, strComputerChecked)
                                NewObjNode.Checked = (strComputerChecked = "checked")
                                NewObjNode.Tag = "server"
                                If Not NewObjNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    NewObjNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    NewObjNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If bSelectNewComputers Then NewObjNode.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            objTreeView.Nodes.Add("D" & strDomain & "\" & objServerRecordSet("Host Name").value, objServerRecordSet("Host Name").value, strComputerChecked, strComputerChecked).Tag = "server"
                        End If
                    End If
                    objServerRecordSet.MoveNext()
                End While
            End If
        Else
            ' Outside tree mode the whole tree view is emptied first, so the domain's computers
            ' replace anything shown before.
            objTreeView.Nodes.Clear()
            If objServerRecordSet.EOF Then
                ' The message node has an empty key and uses the "domainerror" image.
                objTreeView.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                While Not (objServerRecordSet.EOF)
                    strDCStatus = objServerRecordSet("Server Type").value.ToString
                    ' Same grouping and keying as in tree mode. This branch can still use
                    ' objParent when bTreeView is False but a parent was passed.
                    If strDCStatus = DC_KEY Then
                        If Not objParent Is Nothing Then
                            If Not objParent.Nodes.ContainsKey(DC_KEY) Then
                                nodeDomain = objParent.Nodes.Add(DC_KEY, DC_TEXT) : nodeDomain.Tag = DC_KEY
                            End If
                            If Not objParent.Nodes(DC_KEY).Nodes.ContainsKey("D" & objParent.Text & "\" & objServerRecordSet("Host Name").value) Then
                                NewObjNode = objParent.Nodes(DC_KEY).Nodes.Add("D" & objParent.Text & "\" & objServerRecordSet("Host Name").value, objServerRecordSet("Host Name").value, strComputerChecked, strComputerChecked)
                                NewObjNode.Tag = "server"
                                NewObjNode.Checked = (strComputerChecked = "checked")
                                If Not NewObjNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    NewObjNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    NewObjNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If bSelectNewComputers Then NewObjNode.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            ' Without a parent, computers are added flat at the tree's root, keyed
                            ' with strDomain instead of a node's text.
                            objTreeView.Nodes.Add("D" & strDomain & "\" & objServerRecordSet("Host Name").value, objServerRecordSet("Host Name").value, strComputerChecked, strComputerChecked).Tag = "server"
                        End If
                    Else
                        If Not objParent Is Nothing Then
                            If Not objParent.Nodes.ContainsKey(WK_KEY) Then
                                nodeDomain = objParent.Nodes.Add(WK_KEY, WK_TEXT) : nodeDomain.Tag = WK_KEY
                            End If
                            If Not objParent.Nodes(WK_KEY).Nodes.ContainsKey("D" & objParent.Text & "\" & objServerRecordSet("Host Name").value) Then
                                NewObjNode = objParent.Nodes(WK_KEY).Nodes.Add("D" & objParent.Text & "\" & objServerRecordSet("Host Name").value, objServerRecordSet("Host Name").value, strComputerChecked, strComputerChecked)
                                NewObjNode.Tag = "server"
                                NewObjNode.Checked = (strComputerChecked = "checked")
                                If Not NewObjNode.Nodes.ContainsKey(SHARE_TAG) Then
                                    NewObjNode.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    NewObjNode.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If bSelectNewComputers Then NewObjNode.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            objTreeView.Nodes.Add("D" & strDomain & "\" & objServerRecordSet("Host Name").value, objServerRecordSet("Host Name").value, strComputerChecked, strComputerChecked).Tag = "server"
                        End If
                    End If
                    objServerRecordSet.MoveNext()
                End While
            End If
        End If

' Both the normal path and ErrHand arrive here, so the recordsets and connections are closed
' whether or not an error occurred.
CleanUp:

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Call CloseRecordset(objServerRecordSet, True)
            Call CloseConnection(objServerConnection)
        Else
            Call CloseRecordsetEx(objServerRecordSet)
            Call CloseDBConnectionEx(objServerConnection)
            ' Closes the discovery recordset and connection only if an error left them open, since
            ' the normal path has already set them to Nothing.
            If Not objRecordSet Is Nothing Then Call CloseRecordsetEx(objRecordSet)
            If Not objDBConnection Is Nothing Then Call CloseDBConnectionEx(objDBConnection)
        End If
        Exit Function

ErrHand:
        ' Logs the error number and description with the fixed labels "mGlob" and
        ' "GetComputersInDomainexForShares" before the False result is returned.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
        PopulateDomainComputers = False

        Resume CleanUp

    End Function

    ''' <summary>
    ''' Returns True only when strAccountName is not empty and a ListView item is found whose key
    ''' matches the lowercased name. Otherwise it keeps the default result of False.
    ''' </summary>
    Public Function ListItemPresent(ByRef objListView As System.Windows.Forms.ListView, ByRef strAccountName As String) As Boolean
        ' Any error, including one from a null list view, is swallowed, and the function then
        ' returns False.
        On Error Resume Next

        Dim objListItem As System.Windows.Forms.ListViewItem

        If Not Global.DomainTreeForms.DomainScanFunctions.ISEmpty(strAccountName) Then
            ' Clears any earlier error so that only a failure in the lookup below can make the
            ' result False.
            Err.Clear()
            ' The string indexer returns Nothing when no item has this key, and the Nothing check
            ' below handles that case.
            objListItem = objListView.Items(LCase(strAccountName))
            If Err.Number = 0 And Not objListItem Is Nothing Then
                ListItemPresent = True
            End If
        End If

    End Function

End Class
End Namespace
