' Fills a Windows Forms tree with the servers and workstations of one domain, and builds the
' credential record used to connect to a named server. LoadDomainServers first checks the servers
' table of whichever back end is configured (an Access file or SQL Server) for rows of the domain.
' If none exist, it asks a COM support object to enumerate the domain's computers into that table,
' then reads the rows back. Domain controllers are grouped apart from all other machines. The
' credential function relies on ADConnectionManager lookups to find the user name, local flag and
' password for a domain.
Imports NTFSAuditorCommon

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits Form

    ''' <summary>
    ''' Returns False only if an error occurs before the return value is set below. When blnTrue is
    ''' set and a domain node is supplied, the servers are added under that node, which is expected
    ''' to hold a placeholder child. Otherwise tvwActions is cleared and refilled. strChecked serves
    ''' both as the image key of each new node and, when equal to "checked", as its check state.
    ''' blnExpandedAll only changes the selected image of the new server nodes.
    ''' </summary>
    Private Function LoadDomainServers(ByRef tvwActions As System.Windows.Forms.TreeView, ByRef tnComputersNode As System.Windows.Forms.TreeNode, ByRef blnExpandedAll As Boolean, ByRef strChecked As String, Optional ByRef strDomainName As String = "", Optional ByRef blnTrue As Boolean = True) As Boolean
        ' Any runtime error, including one raised when no recordset could be opened, jumps to
        ' ErrHandler, which logs it and resumes at out so the cleanup still runs.
        On Error GoTo ErrHandler
        Dim oADODBConnection As Object
        Dim ARKInfo As Object
        Dim oADODBRecordset As Object
        Dim tnComputersNode1 As TreeNode
        Dim strSQL As String
        Dim rsSQLConnct, cnSQLConnct As Object
        Dim MsgBuildReports1 As Boolean
        Dim blnOK As Boolean
        Dim strCompName As String
        ' The domain to query comes from the node's text when a node is supplied, and from
        ' strDomainName otherwise.
        If blnTrue And Not tnComputersNode Is Nothing Then
            strCompName = tnComputersNode.Text
        Else
            strCompName = strDomainName
        End If
        strSQL = String.Empty
        cnSQLConnct = Nothing
        rsSQLConnct = Nothing
        MsgBuildReports1 = False
        blnOK = False
        ' The Access and SQL back ends name the servers table differently, so the query text
        ' depends on the configured database option.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            strSQL = "Select * from [tblServers]"
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            strSQL = "Select * from [MainDBtblServers]"
        End If
        ' From here on True is returned on every path, including the early exit below and errors
        ' logged by the handler.
        LoadDomainServers = True
        ' Single quotes in the domain name are doubled so the name stays inside the SQL string
        ' literal; for example O'Hare becomes O''Hare.
        strSQL = strSQL & " where [Domain Name]='" & Replace(strCompName, "'", "''") & "'"
        ' For Access, the data source passed is the ARKMain.lst file path. For SQL, it is a
        ' connection name built from the local machine name. A domain already holding rows skips
        ' enumeration entirely.
        If Not mGlob.HasData(strSQL, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("ARKMain.lst", True), "NTFSSecurityAuditor-" & My.Computer.Name)) Then
            ARKInfo = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            ARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                ARKInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ARKInfo.IsMDB = False
                ' The 1=2 condition yields no rows but opens a recordset over the table's columns,
                ' and that recordset is handed to the support object. If it cannot be opened, the
                ' function returns without enumerating.
                If mGlob.GetSQLRecordSet(cnSQLConnct, rsSQLConnct, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then
                    Exit Function
                Else
                    ARKInfo.rsSQLConnct = rsSQLConnct
                End If
            End If
            ' The enumeration for the domain runs here, with the Access file path passed for
            ' either back end.
            ARKInfo.GetComputersInDomain(strCompName, mGlob.CurrentPath("ARKMain.lst", True), 0)
            ' On the SQL path the import recordset and connection are closed as soon as
            ' enumeration finishes, before the servers are read back.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                mGlob.CloseRecordsetEx(rsSQLConnct)
                mGlob.CloseDBConnectionEx(cnSQLConnct)
            End If
            ARKInfo = Nothing
        End If

        ' The rows are read fresh after any enumeration, so machines just imported appear. Access
        ' uses a forward-only, read-only, client-side recordset.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            oADODBConnection = CreateObject("ADODB.Connection")
            oADODBRecordset = CreateObject("ADODB.Recordset")
            mGlob.OpenConnection(oADODBConnection, mGlob.CurrentPath("ARKMain.lst", True))
            mGlob.OpenRecordSet(oADODBRecordset, "Select * from tblServers where [Domain Name]='" & Replace(strCompName, "'", "''") & "'", oADODBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            If mGlob.OpenDBConnectionEx(oADODBConnection, "NTFSSecurityAuditor-" & My.Computer.Name) Then
                mGlob.OpenRecordsetEx(oADODBConnection, oADODBRecordset, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strCompName, "'", "''") & "'")
            End If
        End If

        ' This branch keeps the domain node's existing children and replaces its placeholder
        ' child.
        If blnTrue And Not tnComputersNode Is Nothing Then

            ' With no rows, the placeholder child is relabelled and both it and the domain node
            ' get error images, so the domain shows as having no machines.
            If oADODBRecordset.EOF Then
                tnComputersNode.FirstNode.Text = "No Servers/Workstations found"
                tnComputersNode.ImageKey = "domainerror"
                tnComputersNode.FirstNode.ImageKey = "computererror"
                tnComputersNode.FirstNode.SelectedImageKey = "computererror"
            Else
                ' Nodes(0) is taken to be the placeholder, so it must be the first child when this
                ' runs.
                tnComputersNode.Nodes(0).Remove()
                While Not oADODBRecordset.EOF
                    ' Only the value DC is grouped as a domain controller. Every other server
                    ' type, including an empty one, goes to the Servers/Workstations group.
                    Select Case oADODBRecordset("Server Type").value.ToString
                        Case "DC"
                            If Not tnComputersNode Is Nothing Then
                                ' Group nodes are created on first use, keyed DC or WKC, so a
                                ' domain with no controllers gets no DC group.
                                If Not tnComputersNode.Nodes.ContainsKey("DC") Then
                                    tnComputersNode1 = tnComputersNode.Nodes.Add("DC", "Domain Controllers")
                                    tnComputersNode1.Tag = "DC"
                                End If
                                ' Each server key is D, then the domain node text, a backslash and
                                ' the host name; domain CORP and host FS01 give DCORP\FS01. The
                                ' key check skips duplicate host rows and hosts already in the
                                ' group.
                                If Not tnComputersNode.Nodes("DC").Nodes.ContainsKey("D" & tnComputersNode.Text & "\" & oADODBRecordset("Host Name").value) Then
                                    tnComputersNode1 = tnComputersNode.Nodes("DC").Nodes.Add("D" & tnComputersNode.Text & "\" & oADODBRecordset("Host Name").value, oADODBRecordset("Host Name").value, strChecked, strChecked)
                                    tnComputersNode1.Checked = (strChecked = "checked")
                                    tnComputersNode1.Tag = "server"
                                    If blnExpandedAll = True Then
                                        tnComputersNode1.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                tvwActions.Nodes.Add("D" & strCompName & "\" & oADODBRecordset("Host Name").value, oADODBRecordset("Host Name").value, strChecked, strChecked).Tag = "server"
                            End If
                        Case Else
                            If Not tnComputersNode Is Nothing Then
                                If Not tnComputersNode.Nodes.ContainsKey("WKC") Then
                                    tnComputersNode1 = tnComputersNode.Nodes.Add("WKC", "Servers/Workstations")
                                    tnComputersNode1.Tag = "WKC"
                                End If
                                If Not tnComputersNode.Nodes("WKC").Nodes.ContainsKey("D" & tnComputersNode.Text & "\" & oADODBRecordset("Host Name").value) Then
                                    tnComputersNode1 = tnComputersNode.Nodes("WKC").Nodes.Add("D" & tnComputersNode.Text & "\" & oADODBRecordset("Host Name").value, oADODBRecordset("Host Name").value, strChecked, strChecked)
                                    tnComputersNode1.Checked = (strChecked = "checked")
                                    tnComputersNode1.Tag = "server"
                                    If blnExpandedAll = True Then
                                        tnComputersNode1.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                tvwActions.Nodes.Add("D" & strCompName & "\" & oADODBRecordset("Host Name").value, oADODBRecordset("Host Name").value, strChecked, strChecked).Tag = "server"
                            End If
                    End Select
                    oADODBRecordset.MoveNext()
                End While
            End If
        Else
            ' With no target node, or with blnTrue False, the whole tree is cleared first. The
            ' results then go either under the supplied node or flat at the tree's root.
            tvwActions.Nodes.Clear()
            If oADODBRecordset.EOF Then
                ' The empty-result entry has an empty key and uses the domain error image.
                tvwActions.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                While Not oADODBRecordset.EOF
                    Select Case oADODBRecordset("Server Type").value.ToString
                        Case "DC"
                            If Not tnComputersNode Is Nothing Then
                                If Not tnComputersNode.Nodes.ContainsKey("DC") Then
                                    tnComputersNode1 = tnComputersNode.Nodes.Add("DC", "Domain Controllers")
                                    tnComputersNode1.Tag = "DC"
                                End If
                                If Not tnComputersNode.Nodes("DC").Nodes.ContainsKey("D" & tnComputersNode.Text & "\" & oADODBRecordset("Host Name").value) Then
                                    tnComputersNode1 = tnComputersNode.Nodes("DC").Nodes.Add("D" & tnComputersNode.Text & "\" & oADODBRecordset("Host Name").value, oADODBRecordset("Host Name").value, strChecked, strChecked)
                                    tnComputersNode1.Tag = "server"

                                    tnComputersNode1.Checked = (strChecked = "checked")
                                    If blnExpandedAll = True Then
                                        tnComputersNode1.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                ' Root-level server nodes use the same key shape, built from
                                ' strCompName because no domain node exists.
                                tvwActions.Nodes.Add("D" & strCompName & "\" & oADODBRecordset("Host Name").value, oADODBRecordset("Host Name").value, strChecked, strChecked).Tag = "server"
                            End If
                        Case Else
                            If Not tnComputersNode Is Nothing Then
                                If Not tnComputersNode.Nodes.ContainsKey("WKC") Then
                                    tnComputersNode1 = tnComputersNode.Nodes.Add("WKC", "Servers/Workstations")
                                    tnComputersNode1.Tag = "WKC"
                                End If
                                If Not tnComputersNode.Nodes("WKC").Nodes.ContainsKey("D" & tnComputersNode.Text & "\" & oADODBRecordset("Host Name").value) Then
                                    tnComputersNode1 = tnComputersNode.Nodes("WKC").Nodes.Add("D" & tnComputersNode.Text & "\" & oADODBRecordset("Host Name").value, oADODBRecordset("Host Name").value, strChecked, strChecked)
                                    tnComputersNode1.Tag = "server"

                                    tnComputersNode1.Checked = (strChecked = "checked")
                                    If blnExpandedAll = True Then
                                        tnComputersNode1.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                ' Unlike the node branch, this path has no key check, so duplicate
                                ' host rows produce duplicate root nodes.
                                tvwActions.Nodes.Add("D" & strCompName & "\" & oADODBRecordset("Host Name").value, oADODBRecordset("Host Name").value, strChecked, strChecked).Tag = "server"
                            End If
                    End Select
                    oADODBRecordset.MoveNext()
                End While
            End If
        End If

' Cleanup is shared by normal completion and the error handler. The import recordset and
' connection are closed here too, so an error during enumeration still releases them.
out:
        mGlob.CloseRecordsetEx(rsSQLConnct)
        mGlob.CloseDBConnectionEx(cnSQLConnct)
        ' The reading recordset and connection are closed with the helpers that match how they
        ' were opened: the Access helpers or the SQL Ex helpers.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            mGlob.CloseRecordset(oADODBRecordset, True)
            mGlob.CloseConnection(oADODBConnection)
        Else
            mGlob.CloseRecordsetEx(oADODBRecordset)
            mGlob.CloseDBConnectionEx(oADODBConnection)
        End If
        Exit Function
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainex")
        Resume out
    End Function

    ''' <summary>
    ''' Returns a new DomainUserNameandPasswordInfo holding the given server and domain names. The
    ''' user name and local flag come from the connection table entry for the domain, and the
    ''' password from the connection manager's stored credentials for that user. Handle is not used.
    ''' On any exception the error is logged and the partly filled record is still returned.
    ''' </summary>
    Public Shared Function GetComputerDomainNameUserNamePasswordList(ByVal ServerName As String, ByVal Handle As Integer, ByVal strDomainName As String) As DomainUserNameandPasswordInfo
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        GetComputerDomainNameUserNamePasswordList = New DomainUserNameandPasswordInfo
        Try
            GetComputerDomainNameUserNamePasswordList.ServerName = ServerName
            GetComputerDomainNameUserNamePasswordList.DomainName = strDomainName
            ADConnectionManager.FindUserNameFromConnectionTable(GetComputerDomainNameUserNamePasswordList.DomainName, GetComputerDomainNameUserNamePasswordList.UserName, GetComputerDomainNameUserNamePasswordList.IsLocal)
            ' strUserName is passed empty, while the looked-up user name and the Password field go
            ' in by reference.
            ADConnectionManager.FindCredentailsOfConnectionManager(strUserName, GetComputerDomainNameUserNamePasswordList.UserName, GetComputerDomainNameUserNamePasswordList.Password)
        Catch ex As Exception
            ' The log call reads the legacy Err object rather than ex.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "GetComputerDomainNameUserNamePasswordList")
        End Try
    End Function

End Class
End Namespace
