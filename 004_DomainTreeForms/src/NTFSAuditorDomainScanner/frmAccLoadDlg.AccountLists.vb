Imports Microsoft.Win32
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.OleDb
Imports System.Security
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.ComponentModel.Component
Imports Pelvera.Office.Application.UI
Imports DomainTreeForms

Namespace NTFSAuditorDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the domain controller accounts stored for one server under ReferenceNode, one row at a
    ''' time. strServerName is given without the leading backslashes and gets "\\" added in the
    ''' query, so "DC01" matches rows whose ServerName is "\\DC01". Each node is added through
    ''' Invoke, so this can run off the UI thread while the tree is filled on it.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef strServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        ' With Resume Next, a failing statement is skipped and the next one runs. A row that fails
        ' to show or add still reaches MoveNext, and a failed open simply skips the loop.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim objConnectionSysAuth, objRecordSetSysAuth As Object
        objConnectionSysAuth = Nothing
        objRecordSetSysAuth = Nothing
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            ' On the MDB back end, strDBName names the database file opened below, and the table
            ' is referenced unqualified.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & DomainScanFunctions.Quotes("\\" & strServerName)
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            ' On the SQL back end, strDBName is used twice: as the connection argument and as the
            ' database part of the three-part table name.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & DomainScanFunctions.Quotes("\\" & strServerName)
        End If
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            objConnectionSysAuth = CreateObject("ADODB.Connection")
            objRecordSetSysAuth = CreateObject("ADODB.Recordset")
            If (OpenConnection(objConnectionSysAuth, strDBName)) Then
                If (OpenRecordSet(objRecordSetSysAuth, strQuery, objConnectionSysAuth, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockBatchOptimistic, CursorLocationEnum.adUseClient)) Then
                    While Not objRecordSetSysAuth.EOF
                        ' The cancel flag is checked before each row, so rows already added stay
                        ' in the tree after a cancel.
                        If (_cancelRequested = True) Then  'cancel
                            Exit While
                        End If
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRecordSetSysAuth("Account Name").value.ToString)
                        ' AddItem skips names already under ReferenceNode, so a repeated account
                        ' name adds one node.
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objRecordSetSysAuth("Account Name").value.ToString, objRecordSetSysAuth("Account Type").value.ToString, IsProfile)
                        objRecordSetSysAuth.MoveNext()
                    End While
                End If
            End If
            ' The MDB connection is closed after the loop whether or not the open succeeded.
            CloseConnection(objConnectionSysAuth)
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            If (OpenDBConnectionEx(objConnectionSysAuth, strDBName)) Then
                If (OpenRecordsetEx(objConnectionSysAuth, objRecordSetSysAuth, strQuery)) Then
                    While Not objRecordSetSysAuth.EOF
                        If (_cancelRequested = True) Then
                            Exit While
                        End If
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRecordSetSysAuth("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objRecordSetSysAuth("Account Name").value.ToString, objRecordSetSysAuth("Account Type").value.ToString, IsProfile)
                        objRecordSetSysAuth.MoveNext()
                    End While
                End If
            End If
            CloseDBConnectionEx(objConnectionSysAuth)
        End If
    End Sub

    ''' <summary>
    ''' A new ListViewItem starts with one subitem, its own text, so the Else path normally runs. It
    ''' inserts a second column at index 1 that holds subitem, with ident in its Tag.
    ''' </summary>
    Private Sub AddListViewItem(ByRef lv As ListView, ByVal text As String, ByVal subitem As String, ByVal ident As String)
        Dim item As ListViewItem = lv.Items.Add(text, text, "")
        If item.SubItems.Count > 1 Then
            item.SubItems(0).Text = subitem
            item.SubItems(0).Tag = ident
        Else
            Dim si As New ListViewItem.ListViewSubItem()
            si.Text = subitem
            si.Tag = ident
            item.SubItems.Insert(1, si)
        End If
    End Sub

    ''' <summary>
    ''' Works like AddDCAllAccountsListToListView, but reads the all-accounts table instead of the
    ''' domain controller one. ServerName again gets the "\\" prefix, and nodes are added through
    ''' the same Invoke and cancel checks.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef ServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim objConnectionSysAuth, objRecordSetSysAuth As Object
        objConnectionSysAuth = Nothing
        objRecordSetSysAuth = Nothing
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            ' The space before "=" differs from the DC query but does not change the SQL.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & DomainScanFunctions.Quotes("\\" & ServerName)
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & DomainScanFunctions.Quotes("\\" & ServerName)
        End If
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            objConnectionSysAuth = CreateObject("ADODB.Connection")
            objRecordSetSysAuth = CreateObject("ADODB.Recordset")
            ' The recordset is opened forward-only on a client cursor, so the loop below reads
            ' each row once in order.
            If (OpenConnection(objConnectionSysAuth, strDBName)) Then
                If (OpenRecordSet(objRecordSetSysAuth, strQuery, objConnectionSysAuth, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockBatchOptimistic, CursorLocationEnum.adUseClient)) Then
                    While Not objRecordSetSysAuth.EOF
                        If (_cancelRequested = True) Then  'cancel
                            Exit While
                        End If
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRecordSetSysAuth("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objRecordSetSysAuth("Account Name").value.ToString, objRecordSetSysAuth("Account Type").value.ToString, IsProfile)
                        objRecordSetSysAuth.MoveNext()
                    End While
                End If
            End If
            CloseConnection(objConnectionSysAuth)
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            If (OpenDBConnectionEx(objConnectionSysAuth, strDBName)) Then
                If (OpenRecordsetEx(objConnectionSysAuth, objRecordSetSysAuth, strQuery)) Then
                    ' Same loop as the MDB branch, using the Ex helpers that create and own the
                    ' connection and recordset objects.
                    While Not objRecordSetSysAuth.EOF
                        If (_cancelRequested = True) Then
                            Exit While
                        End If
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRecordSetSysAuth("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, objRecordSetSysAuth("Account Name").value.ToString, objRecordSetSysAuth("Account Type").value.ToString, IsProfile)
                        objRecordSetSysAuth.MoveNext()
                    End While
                End If
            End If
            CloseDBConnectionEx(objConnectionSysAuth)
        End If
    End Sub

    ''' <summary>
    ''' Fills a DataGridView with DC accounts for several servers in one query. Rows already bound
    ''' to the grid are merged into the new result, so repeated calls add to the grid rather than
    ''' replace it.
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next

        Dim strQuery As String = String.Empty
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            ' strServerName is placed raw inside IN ( ), so the caller must pass an already
            ' quoted, comma-separated list, "\\" prefixes included. For example:
            ' '\\DC01','\\DC02'. The column is aliased [Server Name] for the grid header.
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        End If
        Dim cnOLEDBConnection As OleDbConnection = Nothing
        Dim cmdOLEDBCommand As OleDbDataAdapter = Nothing
        Dim cnSQLConnection As SqlConnection = Nothing
        Dim ds As DataSet
        Dim sqlDscmd As SqlDataAdapter
        Dim dt As New DataTable
        ' The current DataSource is kept as dt, so its rows can be merged into the fresh result
        ' below.
        If Not (objgrdview.DataSource Is Nothing) Then
            dt = objgrdview.DataSource
        Else
            objgrdview.DataSource = Nothing
        End If
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            If (DomainScanFunctions.OpenOLEDBConnection(cnOLEDBConnection, strDBName)) Then
                cmdOLEDBCommand = New OleDbDataAdapter(strQuery, cnOLEDBConnection)
                ds = New DataSet
                ' Fill creates the "ResultTable" table in ds from the query's columns.
                cmdOLEDBCommand.Fill(ds, "ResultTable")
                If (Not dt Is Nothing And dt.Rows.Count > 0) Then
                    ' Without a primary key, Merge appends rows. If the grid held 3 rows and the
                    ' query returned 2, the grid is rebound to a 5-row table.
                    ds.Tables("ResultTable").Merge(dt)
                End If

                objgrdview.DataSource = ds.Tables("ResultTable")
            End If
            DomainScanFunctions.CloseOLEDBConnection(cnOLEDBConnection)
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            ' The SQL connection is opened without a database name; the database is named only
            ' inside the query's three-part table name.
            If (DomainScanFunctions.OpenSQLConnection(cnSQLConnection, "", Nothing)) Then
                sqlDscmd = New SqlDataAdapter(strQuery, cnSQLConnection)
                ds = New DataSet
                sqlDscmd.Fill(ds, "ResultTable")
                If (Not dt Is Nothing And dt.Rows.Count > 0) Then
                    ds.Tables("ResultTable").Merge(dt)
                End If

                objgrdview.DataSource = ds.Tables("ResultTable")
                sqlDscmd = Nothing
            End If
            ' Closed after the branch, whether or not the open succeeded.
            DomainScanFunctions.CloseSQLConnection(cnSQLConnection, False, Nothing)
        End If
    End Sub

    Private Sub HandlePlaceholderEvent(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ShowBindingOptions(ByVal sender As Object, ByVal e As System.EventArgs)
        If (ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory) Then
            Dim strProfile As String = ""
            Dim blnProfileSelected As Boolean = False
            ADConnectionManager.GetBindingOptions(strProfile, blnProfileSelected, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Adds one account node under ReferenceNode, keyed by the prefixed account name. Only the
    ''' first node for a given key is added, so a later row with the same name but another type
    ''' leaves the first type in the Tag.
    ''' </summary>
    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)
        Try
            If Not (ReferenceNode.Nodes.ContainsKey("*$^&@" & values)) Then
                ' The new node starts with "unchecked1" as both its normal and selected image.
                ' FindTreeViewItem relies on this key to treat it as searchable.
                ReferenceNode.Nodes.Add("*$^&@" & values, values, "unchecked1", "unchecked1")
                ' The Tag carries the same prefix as the key, followed by the account type.
                ReferenceNode.Nodes("*$^&@" & values).Tag = "*$^&@" & Type
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItem")
        End Try
    End Sub

    ''' <summary>
    ''' Whitespace-only input is ignored. Otherwise the untrimmed text is searched, so leading
    ''' spaces are part of the match.
    ''' </summary>
    Private Sub OnSearchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        If Not String.IsNullOrEmpty(txtSearch.Text.Trim()) Then
            FindTreeViewItem(txtSearch.Text, tvwUserListServers, False)
        End If

    End Sub

    ''' <summary>
    ''' Set by SearchSubNodes during a search and read at the end of FindTreeViewItem. It is reset
    ''' at the start of each search, so a match from an earlier search does not carry over.
    ''' </summary>
    Private _blnSearchMatched As Boolean = False

    ''' <summary>
    ''' Highlights matching nodes in yellow across the whole tree and returns True if any node
    ''' matched. Each top-level node is tested here and then again, with all its children, by
    ''' SearchSubNodes.
    ''' </summary>
    Public Function FindTreeViewItem(ByVal strItemText As String, ByRef tvwItem As TreeView, ByVal blnIgnore As Boolean) As Boolean
        Dim blnExists As Boolean = False
        _blnSearchMatched = False
        Try

            Dim itemNode As TreeNode

            For Each itemNode In tvwItem.Nodes
                ' Only nodes whose image is checked1, unchecked1 or users are tested or recolored;
                ' other nodes keep their color.
                Dim blnCondition As Boolean = (itemNode.ImageKey = "checked1" Or itemNode.ImageKey = "unchecked1" Or itemNode.ImageKey = "users")
                If (blnCondition = True) Then
                    Dim strItemName As String = itemNode.Text
                    ' Contains and StartsWith compare case-sensitively, and only the full-text
                    ' test ignores case. So "Admin" highlights "Administrators", but "adm" does
                    ' not.
                    blnCondition = (strItemName.Contains(strItemText) Or strItemName.StartsWith(strItemText) Or String.Equals(itemNode.Text, strItemText, StringComparison.InvariantCultureIgnoreCase))
                    If (blnCondition = True) Then
                        itemNode.BackColor = Color.Yellow
                        blnExists = True
                    Else
                        itemNode.BackColor = Color.White
                    End If
                End If
                SearchSubNodes(itemNode, strItemText, blnIgnore) 'search recursively
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindTreeViewItem")
        End Try
        ' Matches found below the top level are reported only through _blnSearchMatched, so both
        ' sources are combined here.
        blnExists = blnExists Or _blnSearchMatched
        Return blnExists
    End Function


    ''' <summary>
    ''' Tests one node the same way as FindTreeViewItem, then recurses through every descendant. Any
    ''' match sets _blnSearchMatched.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef Node As TreeNode, ByVal strSearchText As String, ByVal blnIgnore As Boolean)
        Try
            Dim blnCondition As Boolean = (Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Or Node.ImageKey = "users")
            If (blnCondition = True) Then
                Dim strItemName As String = Node.Text
                blnCondition = (strItemName.Contains(strSearchText) Or strItemName.StartsWith(strSearchText) Or String.Equals(Node.Text, strSearchText, StringComparison.InvariantCultureIgnoreCase))
                If (blnCondition = True) Then
                    Node.BackColor = Color.Yellow
                    _blnSearchMatched = True
                Else
                    Node.BackColor = Color.White
                End If
            End If
            blnCondition = (Node.Nodes.Count > 0)
            If (blnCondition = True) Then
                For Each subNode As TreeNode In Node.Nodes
                    SearchSubNodes(subNode, strSearchText, blnIgnore)
                Next 'loop thru subnodes and recursively call same sub to search all
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Only the text box is cleared; highlights from the last search remain until the next search
    ''' recolors the nodes.
    ''' </summary>
    Private Sub OnClearSearchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        txtSearch.Clear()
    End Sub

    ''' <summary>
    ''' Empties the tree and shows the load button only in Active Directory mode.
    ''' OnLoadComputersClick also acts only in that mode.
    ''' </summary>
    Private Sub OnServerOptionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            tvwUserListServers.Nodes.Clear()
            If (ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory) Then
                tsAdd.Visible = True
            Else
                tsAdd.Visible = False
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboHostOption_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub OnLoadComputersClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsAdd.Click
        If (ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory) Then
            Dim strProfile As String = ""
            Dim blnProfileSelected As Boolean = False
            ADConnectionManager.GetBindingOptions(strProfile, blnProfileSelected, Nothing)

            ' Scan-profile computers are filled first, and then the domains with separators are
            ' added to the same tree.
            FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, "computers", True, True)
            FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)


        End If
    End Sub

End Class
End Namespace
