' The form builds one grid of account names from two sets of machines: domain controllers in
' SelectedDC and servers in SelServerNames. On load, each DC's users and groups are first
' enumerated into the Enumerator database. Those rows are then read back, and each loader merges
' its query result with the table already bound to AccountsGrid, so results from successive calls
' pile up in one table. Find narrows both lists with a LIKE match on account name, while Clear or
' an empty search reloads everything. ADConnectionManager.BackEndDatabase picks Access (OleDb) or
' SQL Server tables in every query, and SetNoItemCaption runs after each refresh.
Imports NTFSAuditorCommon
Imports ReportScheduling
Namespace NTFSAUDITOR
Public Class frmAccountFilter
    ''' <summary>
    ''' Passed to WriteToLog as the source label for every error this form logs.
    ''' </summary>
    Private Const MODULE_NAME = "NTFSAuditor-Main-FrmAccountFilter"
    ''' <summary>
    ''' Only the keys are read in this form; each becomes a quoted \\name entry in the ServerName IN
    ''' list for the all-accounts table. Starts empty, so nothing from this side loads unless the
    ''' caller fills or replaces it before Load.
    ''' </summary>
    Private m_HashSrvNames As New Dictionary(Of String, String)
    ''' <summary>
    ''' Each key is passed to CollectUsersAndGroups and used in the DC IN list. Each value is the
    ''' name given to GetUserNamePasswordForDomain.
    ''' </summary>
    Private m_HashSelectedDC As New Dictionary(Of String, String)
    Private m_bisWksEnum As Boolean = False

    Public Property IsWksEnum() As Boolean
        Get
            Return m_bisWksEnum
        End Get
        Set(ByVal value As Boolean)
            m_bisWksEnum = value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps the dictionary reference itself, so Load and Find read whichever object was
    ''' assigned last.
    ''' </summary>
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return m_HashSelectedDC
        End Get
        Set(ByVal value As Dictionary(Of String, String))

            m_HashSelectedDC = value
        End Set
    End Property

    Public Property SelServerNames() As Dictionary(Of String, String)
        Get
            Return m_HashSrvNames
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            m_HashSrvNames = value
        End Set
    End Property

    ''' <summary>
    ''' Setting DialogResult lets a ShowDialog caller tell OK from Cancel; neither handler hands
    ''' back grid contents.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' The parameter hides the field of the same name, so the loop walks whatever dictionary the
    ''' caller passes. An exception from one DC is logged and the loop goes on with the remaining
    ''' DCs.
    ''' </summary>
    Private Sub CollectAllUserAndGroupAccounts(ByVal m_HashSelectedDC As Dictionary(Of String, String), ByVal bIsWksEnum As Boolean)
        Try
            Dim srvName As String
            Dim strDCName As String
            Dim strTargetDC As String
            Dim ObjEnum As NTFSAuditorManager.Enumerator = Nothing

            ' The shared data handler gets these labels before it is handed to the enumerator, so
            ' the enumerator works with a handler that already carries them.
            StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            ObjEnum = New NTFSAuditorManager.Enumerator
            ObjEnum.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            ObjEnum.ConnectionMGRObject = NTFSAuditorCommon.mVariables.gobjConnectionMGR
            ObjEnum.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32
            ' Any other BackEndDatabase value skips the table check.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' The Enumerator tables are checked once, before any DC is enumerated, not once per
            ' key.
            For Each key As String In m_HashSelectedDC.Keys
              Try

                srvName = String.Empty
                ' The key comes from this same dictionary's Keys, so TryGetValue finds it and
                ' srvName receives the stored value.
                m_HashSelectedDC.TryGetValue(key, srvName)

                strDCName = String.Empty
                strTargetDC = String.Empty

                ' strDCName and strTargetDC start empty for each DC and are passed for
                ' GetUserNamePasswordForDomain to fill. Whatever they hold afterwards goes
                ' straight to CollectUsersAndGroups.
                ADConnectionManager.GetUserNamePasswordForDomain(srvName, strDCName, strTargetDC)

                ObjEnum.CollectUsersAndGroups(key, srvName, strDCName, strTargetDC, bIsWksEnum)

              Catch exDC As Exception
                ' In a VB Catch, Err is filled from the caught exception, so this DC's error is
                ' logged before the next key is tried.
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
              End Try

            Next
            ObjEnum = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try
    End Sub


    Private Sub frmAccountFilter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim strSrvNames As String = String.Empty
            Dim strSrvFolders As String = String.Empty

            ' Enumeration runs synchronously inside Load with the IsWksEnum flag fixed at False,
            ' so every grid query below starts only after it returns.
            CollectAllUserAndGroupAccounts(SelectedDC, False)

            For Each Key As String In SelectedDC.Keys
                ' Each key gets a \\ prefix, goes through mGlob.Quotes and is followed by a comma.
                ' For keys DC1 and DC2 the result is Quotes("\\DC1") & "," & Quotes("\\DC2") once
                ' the trailing comma is removed.
                strSrvNames &= NTFSAuditorCommon.mGlob.Quotes("\\" & Key) & ","
            Next
            ' With no keys the string stays empty. The Count check below then skips the query
            ' rather than sending an empty IN list.
            If strSrvNames.EndsWith(",") Then
                strSrvNames = strSrvNames.Remove(strSrvNames.Length - 1, 1)
            End If

            If SelectedDC.Keys.Count > 0 Then
                ' IIf evaluates both DbName and SingleSQLDbName before choosing, so both calls run
                ' whichever back end is set.
                LoadDCAllAccountsListToListView(AccountsGrid, strSrvNames, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))
            End If

            For Each Key As String In SelServerNames.Keys
                ' Each server is processed through CollectAllPrincipalAccounts before the combined
                ' all-accounts query below reads its rows.
                CollectAllPrincipalAccounts(Key)
            Next

            For Each srvName As String In SelServerNames.Keys
                strSrvFolders &= NTFSAuditorCommon.mGlob.Quotes("\\" & srvName) & ","
            Next

            If strSrvFolders.EndsWith(",") Then
                strSrvFolders = strSrvFolders.Remove(strSrvFolders.Length - 1, 1)
            End If

            If SelServerNames.Keys.Count > 0 Then
                ' This second load merges onto the DC rows already bound, so the grid ends with
                ' both lists in one table.
                LoadAllAccountsListToListView(AccountsGrid, strSrvFolders, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))
            End If

            SetNoItemCaption()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmAccountFilter_Load")
        End Try

    End Sub

    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        ' On Error Resume Next skips any failing statement and carries on, so no error reaches the
        ' caller or the log. A failed step just leaves the grid as it was or partly updated.
        On Error Resume Next
        Dim strSelQry As String = String.Empty

        ' strServerName must already be a comma-separated quoted list; it is pasted into the IN
        ' clause as text. If BackEndDatabase is neither option, strSelQry stays empty, neither
        ' branch below runs and the grid is untouched.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSelQry = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strSelQry = "Select [Account Name],[Account Type],[ServerName] as [Server Name] " & _
                        " from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        End If

        Dim adptr As OleDb.OleDbDataAdapter = Nothing
        Dim myConn As OleDb.OleDbConnection = Nothing

        Dim dset As Data.DataSet
        Dim adptrSQL As SqlClient.SqlDataAdapter
        Dim sqlconn As SqlClient.SqlConnection = Nothing

        Dim dtblExisting As New Data.DataTable

        ' If the bound source is not a DataTable, the cast fails and, under Resume Next,
        ' dtblExisting stays the new empty table, so nothing old is merged.
        If Not objgrdview.DataSource Is Nothing Then
            dtblExisting = CType(objgrdview.DataSource, Data.DataTable)
        Else
            objgrdview.DataSource = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The query runs only when the OLE DB connection opens; the close call after the If
            ' runs either way.
            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(myConn, strDBName) Then

                adptr = New OleDb.OleDbDataAdapter(strSelQry, myConn)
                dset = New Data.DataSet
                adptr.Fill(dset, "ResultTable")
                ' Rows are merged only when the bound table has some. ResultTable gets no primary
                ' key from Fill, so Merge appends: a bound table of 3 rows plus 2 fetched rows
                ' yields 5, and reloading the same servers repeats rows.
                If Not dtblExisting Is Nothing And dtblExisting.Rows.Count > 0 Then
                    dset.Tables("ResultTable").Merge(dtblExisting)
                End If
                ' The grid is rebound to the new table, which now holds old plus new rows. The
                ' next call then reads this table as its existing data.
                objgrdview.DataSource = dset.Tables("ResultTable")

            End If
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(myConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' The connection is opened with an empty second argument; the target database is named
            ' inside the query as [strDBName].dbo.
            If DatabaseHelper.OpenSQLConnection(sqlconn, "") Then
                adptrSQL = New SqlClient.SqlDataAdapter(strSelQry, sqlconn)
                dset = New Data.DataSet
                adptrSQL.Fill(dset, "ResultTable")
                If Not dtblExisting Is Nothing And dtblExisting.Rows.Count > 0 Then
                    dset.Tables("ResultTable").Merge(dtblExisting)
                End If
                objgrdview.DataSource = dset.Tables("ResultTable")
                adptrSQL = Nothing
            End If
            ' Close is called whether or not the open succeeded.
            DatabaseHelper.CloseSQLConnection(sqlconn, False)
        End If

    End Sub
    Private Sub tsbFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindButton.Click
        Try
            Dim strFindText As String = String.Empty
            Dim strSrvNames As String = String.Empty
            Dim strSrvFolders As String = String.Empty
            Dim strKey As String = String.Empty

            strFindText = SearchKeyTextBox.Text.Trim()
            ' The search text is trimmed first, so whitespace alone counts as empty and takes the
            ' full-reload branch.
            If Not String.IsNullOrEmpty(strFindText) Then
                For Each strKey In SelectedDC.Keys
                    strSrvNames &= NTFSAuditorCommon.mGlob.Quotes("\\" & strKey) & ","
                Next

                For Each strKey In SelServerNames.Keys
                    strSrvFolders &= NTFSAuditorCommon.mGlob.Quotes("\\" & strKey) & ","
                Next

                If strSrvNames.EndsWith(",") Then
                    strSrvNames = strSrvNames.Remove(strSrvNames.Length - 1, 1)
                End If
                If strSrvFolders.EndsWith(",") Then
                    strSrvFolders = strSrvFolders.Remove(strSrvFolders.Length - 1, 1)
                End If

                ' Unlike the full load, this call is made even when SelectedDC is empty. It clears
                ' the grid itself before querying, so a search never keeps rows from the previous
                ' view.
                LoadDCAllAccountsFiltered(AccountsGrid, strSrvNames, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), strFindText)

                If SelServerNames.Keys.Count > 0 Then
                    ' The filtered server list does not clear the grid; it merges onto the DC
                    ' matches just bound.
                    LoadAllAccountsListFiltered(AccountsGrid, strSrvFolders, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))), strFindText)
                End If
            Else

                For Each strKey In SelectedDC.Keys
                    strSrvNames &= NTFSAuditorCommon.mGlob.Quotes("\\" & strKey) & ","
                Next

                If strSrvNames.EndsWith(",") Then
                    strSrvNames = strSrvNames.Remove(strSrvNames.Length - 1, 1)
                End If
                ' Cleared here because LoadDCAllAccountsListToListView merges with any bound
                ' table. Without this, the full list would be appended to the filtered rows
                ' already shown.
                AccountsGrid.DataSource = Nothing
                LoadDCAllAccountsListToListView(AccountsGrid, strSrvNames, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))

                For Each strKey In SelServerNames.Keys
                    strSrvFolders &= NTFSAuditorCommon.mGlob.Quotes("\\" & strKey) & ","
                Next
                If strSrvFolders.EndsWith(",") Then
                    strSrvFolders = strSrvFolders.Remove(strSrvFolders.Length - 1, 1)
                End If
                If SelServerNames.Keys.Count > 0 Then
                    LoadAllAccountsListToListView(AccountsGrid, strSrvFolders, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))
                End If

            End If

            SetNoItemCaption()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tsbFind_Click")
        End Try

    End Sub

    ''' <summary>
    ''' The user text is wrapped as %text%, so "adm" matches any account name containing adm, such
    ''' as Administrator. Any % or _ the user types keeps its LIKE meaning.
    ''' </summary>
    Public Sub LoadDCAllAccountsFiltered(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String, ByVal strUserName As String)
        On Error Resume Next
        Dim strSelQry As String = String.Empty
        Dim strDCUserName As String = String.Empty

        strDCUserName = String.Empty
        strDCUserName = "%" & strUserName & "%"

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' OleDb parameters are positional, so the single ? takes the one parameter added
            ' below; its @AccountName name does not matter here.
            strSelQry = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in (" & strServerName & ") and [Account Name] like ?"

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strSelQry = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] in  (" & strServerName & ") and [Account Name] like @AccountName"
        End If


        Dim adptr As OleDb.OleDbDataAdapter = Nothing
        Dim myConn As OleDb.OleDbConnection = Nothing

        Dim dset As Data.DataSet
        Dim adptrSQL As SqlClient.SqlDataAdapter
        Dim sqlconn As SqlClient.SqlConnection = Nothing

        Dim dtblExisting As Data.DataTable
        dtblExisting = New Data.DataTable

        ' Clearing first means dtblExisting is always the new empty table. The Merge below adds
        ' nothing, and the grid shows only the filtered rows.
        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(myConn, strDBName) Then

                adptr = New OleDb.OleDbDataAdapter(strSelQry, myConn)
                adptr.SelectCommand.Parameters.AddWithValue("@AccountName", strDCUserName)
                dset = New Data.DataSet
                adptr.Fill(dset, "ResultTable")
                If Not dtblExisting Is Nothing Then
                    dset.Tables("ResultTable").Merge(dtblExisting)
                End If
                objgrdview.DataSource = dset.Tables("ResultTable")

            End If
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(myConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenSQLConnection(sqlconn, "") Then
                adptrSQL = New SqlClient.SqlDataAdapter(strSelQry, sqlconn)
                adptrSQL.SelectCommand.Parameters.AddWithValue("@AccountName", strDCUserName)
                dset = New Data.DataSet
                adptrSQL.Fill(dset, "ResultTable")
                If Not dtblExisting Is Nothing Then
                    dset.Tables("ResultTable").Merge(dtblExisting)
                End If
                objgrdview.DataSource = dset.Tables("ResultTable")
                adptrSQL = Nothing
            End If
            DatabaseHelper.CloseSQLConnection(sqlconn, False)
        End If
    End Sub

    ''' <summary>
    ''' Each key is quoted and passed as the IN list text on its own. The grid is cleared first, and
    ''' every call merges with the rows already bound, so the grid ends with all reloads together.
    ''' </summary>
    Private Sub tsbClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        Try
            Dim strKey As String
            SearchKeyTextBox.Clear()
            AccountsGrid.DataSource = Nothing

            ' One query is sent per key. With both dictionaries empty no loader runs, the grid
            ' stays unbound and SetNoItemCaption shows the label.
            For Each strKey In SelectedDC.Keys
                LoadDCAllAccountsListToListView(AccountsGrid, NTFSAuditorCommon.mGlob.Quotes("\\" & strKey), CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))
            Next

            For Each strKey In SelServerNames.Keys
                LoadAllAccountsListToListView(AccountsGrid, NTFSAuditorCommon.mGlob.Quotes("\\" & strKey), CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))
            Next

            SetNoItemCaption()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tsbClear.Click")
        End Try

    End Sub
    Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Integer, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)
        Dim arrstrSelNames As New List(Of String)
        Try
            Dim strTargetDC As String = String.Empty

            If InStr(strTargetDC, "\") <> 0 Then
                strTargetDC = Mid(strTargetDC, InStr(strTargetDC, "\") + 1)
            End If
            If Not String.IsNullOrEmpty(strTargetDC) Then

                CollectAllPrincipalAccounts(strTargetDC)
                LoadAllAccountsListToListView(AccountsGrid, strTargetDC, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))))

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateSecurityPrincipals")
        End Try
    End Sub


    ''' <summary>
    ''' Same flow as LoadDCAllAccountsListToListView, but against tblAllAccounts or
    ''' EnumerationtblAllAccounts. Here Merge runs whenever a table is bound, even one with no rows.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strSelQry As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            strSelQry = "Select [Account Name],[Account Type],[ServerName] as [Server Name] " & _
                                    " from [tblAllAccounts] where [ServerName] in (" & ServerName & ")"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            strSelQry = "Select [Account Name],[Account Type],[ServerName] as [Server Name] " & _
                                    " from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & ServerName & ")"

        End If

        Dim adptr As OleDb.OleDbDataAdapter = Nothing
        Dim myConn As OleDb.OleDbConnection = Nothing

        Dim dset As Data.DataSet
        Dim adptrSQL As SqlClient.SqlDataAdapter
        Dim sqlconn As SqlClient.SqlConnection

        ' A new SqlConnection object is created here and handed to OpenSQLConnection, unlike the
        ' DC loader, which passes Nothing.
        sqlconn = New SqlClient.SqlConnection
        Dim dtblExisting As New Data.DataTable


        If Not objgrdview.DataSource Is Nothing Then
            dtblExisting = CType(objgrdview.DataSource, Data.DataTable)
        Else
            objgrdview.DataSource = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(myConn, strDBName) Then

                adptr = New OleDb.OleDbDataAdapter(strSelQry, myConn)
                dset = New Data.DataSet
                adptr.Fill(dset, "ResultTable")
                If Not dtblExisting Is Nothing Then
                    dset.Tables("ResultTable").Merge(dtblExisting)
                End If
                objgrdview.DataSource = dset.Tables("ResultTable")

            End If
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(myConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenSQLConnection(sqlconn, "") Then
                adptrSQL = New SqlClient.SqlDataAdapter(strSelQry, sqlconn)
                dset = New Data.DataSet
                adptrSQL.Fill(dset, "ResultTable")
                If Not dtblExisting Is Nothing Then
                    dset.Tables("ResultTable").Merge(dtblExisting)
                End If
                objgrdview.DataSource = dset.Tables("ResultTable")
                adptrSQL = Nothing
            End If
            DatabaseHelper.CloseSQLConnection(sqlconn, False)
        End If
    End Sub
    ''' <summary>
    ''' Matches account names containing strUserName, as the DC filter does, but keeps any bound
    ''' table and merges into it. Called after LoadDCAllAccountsFiltered, the grid ends with DC
    ''' matches plus server matches.
    ''' </summary>
    Public Sub LoadAllAccountsListFiltered(ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strDBName As String, ByVal strUserName As String)
        On Error Resume Next
        Dim strSelQry As String = String.Empty
        Dim strDCUserName As String = String.Empty

        strDCUserName = String.Empty
        strDCUserName = "%" & strUserName & "%"

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSelQry = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblAllAccounts] where [ServerName] in  (" & ServerName & ") and [Account Name] like ?"

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strSelQry = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in  (" & ServerName & ") and [Account Name] like @AccountName"

        End If


        Dim adptr As OleDb.OleDbDataAdapter = Nothing
        Dim myConn As OleDb.OleDbConnection = Nothing

        Dim dset As Data.DataSet
        Dim adptrSQL As SqlClient.SqlDataAdapter
        Dim sqlconn As SqlClient.SqlConnection
        sqlconn = New SqlClient.SqlConnection

        Dim dtblExisting As Data.DataTable
        dtblExisting = New Data.DataTable

        If Not objgrdview.DataSource Is Nothing Then
            dtblExisting = CType(objgrdview.DataSource, Data.DataTable)
        Else
            objgrdview.DataSource = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(myConn, strDBName) Then

                adptr = New OleDb.OleDbDataAdapter(strSelQry, myConn)
                ' As in the DC filter, OleDb binds this value to the ? by position, while SQL
                ' Server binds it by the @AccountName name.
                adptr.SelectCommand.Parameters.AddWithValue("@AccountName", strDCUserName)
                dset = New Data.DataSet
                adptr.Fill(dset, "ResultTable")
                If Not dtblExisting Is Nothing Then
                    dset.Tables("ResultTable").Merge(dtblExisting)
                End If
                objgrdview.DataSource = dset.Tables("ResultTable")

            End If
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(myConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DatabaseHelper.OpenSQLConnection(sqlconn, "") Then
                adptrSQL = New SqlClient.SqlDataAdapter(strSelQry, sqlconn)
                adptrSQL.SelectCommand.Parameters.AddWithValue("@AccountName", strDCUserName)
                dset = New Data.DataSet
                adptrSQL.Fill(dset, "ResultTable")
                If Not dtblExisting Is Nothing Then
                    dset.Tables("ResultTable").Merge(dtblExisting)
                End If
                objgrdview.DataSource = dset.Tables("ResultTable")
                adptrSQL = Nothing
            End If
            DatabaseHelper.CloseSQLConnection(sqlconn, False)
        End If
    End Sub
    Private Sub CollectAllPrincipalAccounts(ByVal strTargetDC As String)
        Dim intIndex As Short
        Dim strTempPath As String
        Dim varShortPathArray() As String = Nothing
        Dim ObjEnum As NTFSAuditorManager.Enumerator = Nothing

        intIndex = 0
        Try
            ' This path labels the shared handler "Power Search", while the DC enumeration uses
            ' "Reports"; both use the same tab label.
            StartupHelpers.GObj_DataHandler.GStr_Resource = "Power Search"
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            ObjEnum = New NTFSAuditorManager.Enumerator
            ObjEnum.GObj_DataHandler = StartupHelpers.GObj_DataHandler

            intIndex = 0

            ReDim varShortPathArray(intIndex + 1)
            strTempPath = strTargetDC
            ' Only the text after the first backslash is kept: "DOMAIN\SRV1" becomes "SRV1",
            ' because Mid starts one character past it. A name without a backslash is used
            ' unchanged.
            If InStr(strTempPath, "\") <> 0 Then
                strTempPath = Mid(strTempPath, InStr(strTempPath, "\") + 1)
            End If

            varShortPathArray(intIndex) = strTempPath

            ' Like the DC enumeration, this checks the Enumerator tables for the chosen back end
            ' before the grid queries read them.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllPrincipalAccounts")
        Finally
            ObjEnum = Nothing
            varShortPathArray = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Pressing Enter in the search box runs the same handler as the Find button, so both paths
    ''' filter identically.
    ''' </summary>
    Private Sub tstxtSearchkey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchKeyTextBox.KeyDown
        If e.KeyValue = Keys.Enter Then
            tsbFind_Click(FindButton, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' The label is shown and brought in front of the grid when the grid has no rows, an unbound
    ''' grid included; otherwise it is hidden and sent behind. If the grid allows adding rows, its
    ''' blank new row counts toward Rows.Count.
    ''' </summary>
    Public Sub SetNoItemCaption()
        Try
            If AccountsGrid.Rows.Count > 0 Then
                NoItemLabel.Visible = False
                NoItemLabel.SendToBack()
            Else
                NoItemLabel.Visible = True
                NoItemLabel.BringToFront()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetNoItemCaption")
        End Try
    End Sub
End Class
End Namespace
