' Fills the wizard's account grid and selected-account list, shows balloon help for the account
' box, and reads task and report settings from the back-end database. Every database method checks
' ADConnectionManager.BackEndDatabase to choose between an Access (MDB) path and a SQL Server
' path, builds its query text for that back end, and opens and closes its own connection. Typed
' accounts go into lvwSelectedAccounts keyed by their lower-cased name, and profile accounts are
' merged into a given ListView from a dictionary. Server names are turned into "\\host" strings
' for SQL IN lists. FolderToolTip is the one tooltip shared by the show and clear methods.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Populate account list"

    ''' <summary>
    ''' Binds objgrdview to the distinct name, type and server rows for the given servers. strFilter
    ''' is placed inside an IN (...) clause unchanged, so callers must pass a comma-separated list
    ''' that is already quoted. strDBName is the MDB path on the OLE DB branch and the database name
    ''' on the SQL branch.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        ' Any failure, such as a connection, query or Fill error, moves on to the next statement
        ' with no report, so the grid can end up unbound.
        On Error Resume Next
        Dim strSQL As String = String.Empty
        Dim adp_rs As OleDb.OleDbDataAdapter = Nothing
        Dim cnObjcommon As OleDb.OleDbConnection = Nothing
        Dim sqlcnObjcommon As SqlClient.SqlConnection = Nothing
        Dim ds As DataSet = Nothing
        Dim sadp_rs As SqlClient.SqlDataAdapter = Nothing

        Dim ServersList As String = String.Empty
        For Each strval As String In Servernames
            ' Each name gets a leading "\\" and its single quotes doubled. Example:
            ' {"SRV1","O'Brien"} gives '\\SRV1','\\O''Brien', before the trailing comma is
            ' removed.
            ServersList += "'\\" & Replace(strval, "'", "''") & "',"

        Next
        ' The trailing comma is removed only if at least one server was appended.
        If NTFSAuditorCommon.mGlob.ISEmpty(ServersList) = False Then
            ServersList = Strings.Left(ServersList, Len(ServersList) - 1)
        End If
        ' BackEndDatabase MDB reads tblAllAccounts through OLE DB, SQL reads
        ' EnumerationtblAllAccounts on SQL Server; any other value leaves strSQL empty and no query
        ' runs.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If NTFSAuditorCommon.mGlob.ISEmpty(strFilter) = True Then
                ' With no type filter the rows come back unsorted; the filtered query adds ORDER
                ' BY [Account Name].
                strSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & ServersList & ")"
            Else
                strSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & ServersList & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If NTFSAuditorCommon.mGlob.ISEmpty(strFilter) = True Then

                ' Any "]" in the database name is doubled so that it stays inside the brackets of
                ' the three-part name [db].dbo.[EnumerationtblAllAccounts].
                strSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & ServersList & ")"
            Else
                strSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & ServersList & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        cnObjcommon = Nothing
        adp_rs = Nothing
        sqlcnObjcommon = Nothing
        ' The grid is unbound before the query runs, so a failed connection leaves it empty
        ' instead of showing the previous results.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            'get the list of accounts from the table tblAllAccounts
            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(cnObjcommon, strDBName) = True Then
                adp_rs = New OleDb.OleDbDataAdapter(strSQL, cnObjcommon)
                ds = New DataSet()
                ' Fill opens the query and copies every row into a DataTable named "ResultTable",
                ' which is then bound to the grid.
                adp_rs.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
            End If
            ' The close call runs even when the open failed, because it sits outside the If.
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(cnObjcommon)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If NTFSAuditorCommon.mGlob.OpenSQLConnection(sqlcnObjcommon, "") = True Then
                sadp_rs = New SqlClient.SqlDataAdapter(strSQL, sqlcnObjcommon)
                ds = New DataSet()
                sadp_rs.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
                sadp_rs = Nothing
            End If
            NTFSAuditorCommon.mGlob.CloseSQLConnection(sqlcnObjcommon, False)
        End If
    End Sub
#End Region

#Region "Select Accounts"
    ''' <summary>
    ''' The name is trimmed and checked by IsValidAccountName only when it is non-empty. A blank
    ''' entry keeps bValidAccount False and shows the format warning. A valid name is added only if
    ''' ListItemPresent does not already report it.
    ''' </summary>
    Private Sub AddAccountButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim bValidAccount As Boolean
        Dim strAccountName As String
        Dim strMessage As String = String.Empty
        strAccountName = Trim(AccountNameTextBox.Text)
        If Not String.IsNullOrEmpty(strAccountName) Then
            bValidAccount = NTFSAuditorCommon.mGlob.IsValidAccountName(strAccountName)
        End If
        If bValidAccount = True Then
            If ListItemPresent(Me.lvwSelectedAccounts, strAccountName) = False Then
                ' The item key is the lower-cased name and the text keeps the typed case. For
                ' example, "CORP\Bob" is stored under the key "corp\bob".
                lvwSelectedAccounts.Items.Add(LCase(strAccountName), strAccountName, "")
                AccountNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(Quotes(strAccountName) & " already exists in the list.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If


        Else
            MessageBox.Show("Enter a valid account name in domain \account name format.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End If
        ' After every attempt, successful or not, the first item is selected again and focus
        ' returns to the text box if it is enabled.
        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items(0).Selected = True
        End If
        If AccountNameTextBox.Enabled = True Then
            AccountNameTextBox.Focus()
        End If
        ' OnSearchReset runs after every attempt. cmdCancel is then enabled only while the list
        ' holds at least one account.
        Me.OnSearchReset()
        If Me.lvwSelectedAccounts.Items.Count > 0 Then
            cmdCancel.Enabled = True
        Else
            cmdCancel.Enabled = False
        End If
    End Sub

    Private Sub ShowAccountTooltips(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & _
                     "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & _
                     "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                     "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                     "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & _
                     "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & _
                     "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                     "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                     "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub
#End Region


    '=============================================================================
    ' Puts a tool tip on a control and displays a
    ' balloon tip message.
    '=============================================================================
    Private Sub ShowToolTip(ByVal ctlThisControl As String, _
                           ByRef ctl As IWin32Window, _
                           Optional ByVal sTitle As String = "", _
                           Optional ByRef nIcon As ToolTipIcon = ToolTipIcon.None)

        ' ctlThisControl carries the message text and ctl is the control the balloon points at.
        ' All settings are applied to the shared FolderToolTip before Show displays the balloon
        ' for 10000 ms.
        With FolderToolTip

            ' Assign title.
            .ToolTipTitle = sTitle

            ' Assign icon, if any.
            .ToolTipIcon = nIcon

            ' Remove tool tip if control loses focus or mouse is moved away from it.
            .ShowAlways = False

            ' Make tool tip appear in Balloon style
            .IsBalloon = True

            ' Give it a color.
            .BackColor = Color.AliceBlue

            ' Show the tool tip on the control, with the message.
            ' tool tip is removed after 10 seconds.
            .Show(ctlThisControl, ctl, 10000)

        End With
    End Sub


    ''' <summary>
    ''' A click anywhere on the form clears every balloon on FolderToolTip.
    ''' HandleMouseDownHideTooltips does the same for clicks inside the account text box.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        FolderToolTip.RemoveAll()
    End Sub

    Private Sub HandleEnterKey(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles AccountNameTextBox.KeyDown
        If eventArgs.KeyValue = System.Windows.Forms.Keys.Enter Then
        End If
    End Sub

    Private Sub HandleMouseDownHideTooltips(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles AccountNameTextBox.MouseDown
        ' remove the tool tip
        FolderToolTip.RemoveAll()
    End Sub
    ''' <summary>
    ''' Adds each dictionary key that ListItemPresent does not already report, using the account
    ''' name as both key and text. Item 0 of the key's list becomes the second column's text and
    ''' item 1 becomes its Tag. Any exception is logged, and items added before it remain in the
    ''' list.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As Generic.Dictionary(Of String, List(Of String)))
        Try
            Dim SelList As List(Of String)
            Dim acct As System.Windows.Forms.ListViewItem
            Dim SubItem As System.Windows.Forms.ListViewItem.ListViewSubItem
            If dctUserAccounts.Keys.Count > 0 Then
                For Each Account As String In dctUserAccounts.Keys
                    SelList = New List(Of String)()
                    ' The list variable is replaced by the dictionary's value. The key comes from
                    ' Keys, so the lookup finds it.
                    dctUserAccounts.TryGetValue(Account, SelList)
                    If ListItemPresent(objListView, Account) = False Then
                        acct = objListView.Items.Add(Account, Account, "")
                        ' A newly added ListViewItem normally holds one subitem, its own text, so
                        ' the Else branch usually runs and inserts the value column at index 1.
                        If acct.SubItems.Count > 1 Then
                            If SelList.Count > 0 Then
                                acct.SubItems(0).Text = SelList.Item(0).ToString
                                If SelList.Count >= 2 Then
                                    acct.SubItems(0).Tag = SelList.Item(1).ToString
                                End If
                            End If
                        Else
                            SubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
                            ' Example: {"Read","R"} gives a subitem with text "Read" and Tag "R".
                            ' An empty list inserts a blank subitem.
                            If SelList.Count > 0 Then
                                SubItem.Text = SelList.Item(0).ToString
                                If SelList.Count >= 2 Then
                                    SubItem.Tag = SelList.Item(1).ToString
                                End If
                            End If
                            acct.SubItems.Insert(1, SubItem)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "AddAccountFromProfile")
        End Try
    End Sub
#Region "Share Permission"
    ''' <summary>
    ''' Returns the task's hosts from tblHostsListForObjectEnum as a parenthesised, comma-separated
    ''' list of Quotes("\\host") values, ready for an IN clause. It returns an empty string when
    ''' there are no rows or when an error occurs. On SQL Server the table name is prefixed with the
    ''' name from GetTableResName.
    ''' </summary>
    Private Function PrepareSelectedServersList(ByRef strTaskName As String) As String
        Dim strServerName As String = String.Empty
        Dim objRs As Object = Nothing
        Dim cn As Object = Nothing
        Dim bConnOpen As Boolean = False
        Dim bRecordsetOpen As Boolean = False
        Dim strHostName As String
        Dim strResName As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                bConnOpen = OpenConnection(cn, GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bConnOpen = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strResName = GObj_DataHandler.GetTableResName("Power Search")
            End If
            If bConnOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRs = CreateObject("ADODB.Recordset")

                    bRecordsetOpen = OpenRecordSet(objRs, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName), cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bRecordsetOpen = mGlob.OpenRecordsetEx(cn, objRs, "Select * from [" & strResName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName))
                End If

                If bRecordsetOpen Then
                    While Not objRs.EOF
                        strHostName = objRs("Host Name").Value
                        ' InStr gives the position of the first backslash, and any non-zero
                        ' position counts as True. Mid keeps only the text after that backslash,
                        ' so "CORP\FS01" becomes "FS01" and then "\\FS01".
                        If InStr(strHostName, "\") Then
                            strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                        End If
                        strServerName = strServerName & Quotes("\\" & strHostName) & ","
                        objRs.MoveNext()
                    End While
                    ' Each flag is cleared just before its object is closed. If a close throws,
                    ' the Catch block then does not try to close the same object again.
                    bRecordsetOpen = False

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRs, True)
                    Else
                        NTFSAuditorCommon.mGlob.CloseRecordsetEx(objRs)
                    End If
                End If
                bConnOpen = False
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(cn)
                Else
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
                End If
            End If

            ' Len is non-zero only when at least one host was added. The final comma is dropped
            ' and the list is wrapped, for example ("\\A","\\B") with the quoting that Quotes
            ' applies.
            If Len(strServerName) Then
                strServerName = "(" & Strings.Left(strServerName, Len(strServerName) - 1) & ")"
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "PrepareSelectedServersListForShareEnum")
            ' Any partly built list is discarded, so callers see an empty string on failure.
            strServerName = String.Empty
            If bRecordsetOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRs, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(objRs)
                End If
            End If
            If bConnOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(cn)
                Else
                    DatabaseHelper.CloseDBConnectionEx(cn)
                End If
            End If
        End Try
        PrepareSelectedServersList = strServerName
    End Function

#End Region

#Region "Functions"

    '----------------------------------GetFolderPermBuiltinReportLevelOptions----------------------------------
    '-------------------------------------------------------------------------------------------------
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, Optional ByVal strTaskName As String = "")
        ' Sets blnHideIdenticalPermissions from the first row of tblFolderPermReportLevelOptions
        ' that matches the report ID, the task name, or both. The value stays False unless that
        ' row holds "Y". If both keys are empty, no connection is opened. On MDB, strResName is
        ' cleared, so no table prefix is used there.
        On Error GoTo ErrHandler
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim bCN_IsOpen As Boolean = False
        Dim bRS_IsOpen As Boolean = False
        Dim strcriteria As String
        Dim strSql As String

        bCN_IsOpen = False
        bRS_IsOpen = False


        blnHideIdenticalPermissions = False
        If NTFSAuditorCommon.mGlob.ISEmpty(strReportID) = False Or NTFSAuditorCommon.mGlob.ISEmpty(strTaskName) = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then 'MDB
                cn = CreateObject("ADODB.Connection")
                bCN_IsOpen = OpenConnection(cn, strDBFullPath)
                strResName = ""
            Else 'Using SQL 
                bCN_IsOpen = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, strDBFullPath)
            End If

            If bCN_IsOpen = True Then
                strcriteria = Nothing
                ' Example: ReportID "R1" with TaskName "T1" appends WHERE [ReportID] =
                ' Quotes("R1") AND [TaskName] = Quotes("T1"). A task name alone yields " WHERE
                ' [TaskName] = ...", with its own leading space.
                strSql = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "
                If NTFSAuditorCommon.mGlob.ISEmpty(strReportID) = False Then
                    strcriteria = "WHERE [ReportID] = " & Quotes(strReportID)
                End If
                If NTFSAuditorCommon.mGlob.ISEmpty(strTaskName) = False Then
                    If NTFSAuditorCommon.mGlob.ISEmpty(strcriteria) = False Then
                        strcriteria = strcriteria & " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        strcriteria = " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If
                strSql += strcriteria

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then 'MDB
                    rs = CreateObject("ADODB.Recordset")
                    bRS_IsOpen = OpenRecordSet(rs, strSql, cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                Else 'SQL
                    bRS_IsOpen = mGlob.OpenRecordsetEx(cn, rs, strSql)
                End If

                If bRS_IsOpen = True Then
                    If Not rs.EOF Then
                        ' Only the first returned row is read, and any value other than "Y" gives
                        ' False.
                        blnHideIdenticalPermissions = IIf(rs("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then 'MDB
                        NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
                    Else 'SQL
                        DatabaseHelper.CloseRecordsetEx(rs)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then 'MDB
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else 'SQL
                    DatabaseHelper.CloseDBConnectionEx(cn)
                End If

            End If
        End If
' Exit_Sub is reached both after normal completion and through Resume from ErrHandler. It closes
' any recordset or connection object that is still referenced.
Exit_Sub:
        If IsNothing(rs) = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            Else
                DatabaseHelper.CloseRecordsetEx(rs)
            End If
        End If

        If IsNothing(cn) = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(cn)
            Else
                DatabaseHelper.CloseDBConnectionEx(cn)
            End If
        End If

        Exit Sub
ErrHandler:
        ' The error is logged under the module name "mGlob", then control resumes at the cleanup
        ' block.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")

        Resume Exit_Sub

    End Sub

#End Region
End Class

End Namespace
