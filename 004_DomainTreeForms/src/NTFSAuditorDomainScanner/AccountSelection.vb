' Backs a wizard page where the user names a profile and builds a list of user or group accounts
' in lvwSelectedAccounts. Accounts arrive three ways: typed and checked by IsValidAccountName,
' picked from checked nodes in the browse dialog's tree, or reloaded from the shared
' UserProfileInfo. Each path adds list items keyed by account name, with an optional Account Type
' sub-item whose Tag holds a domain or server. Validate gates the page, Save copies the list into
' UserProfInfoObject through StoreSelectedAccounts, and Load in mode 1 rebuilds it from there. The
' database helpers branch on ADConnectionManager.BackEndDatabase between a Jet MDB file and SQL
' Server.
Imports System.Data.SqlClient
Imports NTFSAuditorCommon
Imports DomainTreeForms
Imports Pelvera.Office.Application.UI
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSAuditorDomainScanner
''' <summary>
''' Wizard page that owns the account list and writes it into the UserProfileInfo shared with the
''' other wizard pages.
''' </summary>
Public Class AccountSelection
    Inherits FormView
    Implements IWizardViewTransition

    ''' <summary>
    ''' File name that Collect and HasData join to UserProfInfoObject.AppPath to get the MDB
    ''' enumeration database path.
    ''' </summary>
    Public Const ENUMERATION As String = "Enumeration.ark"
    ''' <summary>
    ''' Module name written into every log entry this class produces, next to the method name.
    ''' </summary>
    Public Const MODULE_NAME As String = "AccountSelection"

    ''' <summary>
    ''' Together with the four properties below, tells the wizard host that this page offers Cancel
    ''' and Finish but neither Back nor Next, and needs no validation when going back.
    ''' </summary>
    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get

            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
        Get

            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get

            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get

            Return False
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Backing field for UserProfInfoObject. The same object is read by Validate, Collect and Load
    ''' and written by StoreSelectedAccounts, so it carries the selection between pages.
    ''' </summary>
    Private varUserProfInfoObject As UserProfileInfo
    Public Property UserProfInfoObject() As UserProfileInfo
        Get
            Return varUserProfInfoObject
        End Get
        Set(ByVal value As UserProfileInfo)
            varUserProfInfoObject = value
        End Set
    End Property

    ''' <summary>
    ''' The profile object is stored before InitializeComponent runs. InitializeItems must come
    ''' after InitializeComponent because it configures lvwSelectedAccounts, which
    ''' InitializeComponent creates.
    ''' </summary>
    Public Sub New(ByVal viewName As String, ByVal objUserProfInfoObject As UserProfileInfo)
        MyBase.New(viewName)
        UserProfInfoObject = objUserProfInfoObject

        InitializeComponent()
        InitializeItems()

    End Sub

    ''' <summary>
    ''' Shows a balloon tip anchored on the given control for 10000 ms, which is ten seconds.
    ''' ShowAlways is False, so the tip shows only while the form is active. Title and icon default
    ''' to empty and None.
    ''' </summary>
    Private Sub ShowToolTip(ByVal strMessage As String, ByVal win As System.Windows.Forms.IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef TipIcon As System.Windows.Forms.ToolTipIcon = ToolTipIcon.None)
        With ToolTip1
            .ToolTipTitle = strTitle
            .ToolTipIcon = TipIcon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(strMessage, win, 10000)
        End With
    End Sub

    ''' <summary>
    ''' Shows help text on the expected account name formats, anchored on the account name text box.
    ''' </summary>
    Private Sub cmdInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & _
                   "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & _
                   "Example. " & vbCrLf & _
                   "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                   "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                   "For Local account, <Server Name>\<Account name>", _
                    txtSpecifyAccountName, "Specify User/Group Accounts", TipIcon:=ToolTipIcon.Info)
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & _
                   "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & _
                   "Example. " & vbCrLf & _
                   "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                   "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                   "For Local account, <Server Name>\<Account name>", _
                    txtSpecifyAccountName, "Specify User/Group Accounts", TipIcon:=ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Lets the wizard leave the page only when the profile name is non-blank and at least one
    ''' account is listed. A new profile also needs a name not already saved. Each branch returns
    ''' inside the Try, so the Finally still sets IsDirty on every path.
    ''' </summary>
    Public Overloads Overrides Function Validate() As Boolean

        Try

            ' The name is trimmed first, so a name made only of spaces counts as empty.
            If Not String.IsNullOrEmpty(txtProfileName.Text.Trim()) Then
                If lvwSelectedAccounts.Items.Count > 0 Then
                    ' When OperationMode is 1 (the mode in which Load shows the profile name
                    ' read-only), the duplicate-name check is skipped, because the name shown is
                    ' the profile's own.
                    If UserProfInfoObject.OperationMode = 1 Then
                        Return True
                    ElseIf IsSavedProfileExists(UserProfInfoObject.DatabasePath, txtProfileName.Text.Trim()) Then
                        ShowToolTip("Profile already exists.", _
                               txtProfileName, _
                               strTitle:="NTFS Security Auditor", _
                               TipIcon:=ToolTipIcon.Info)
                        ShowToolTip("Profile already exists.", _
                               txtProfileName, _
                               strTitle:="NTFS Security Auditor", _
                               TipIcon:=ToolTipIcon.Info)
                        Return False
                    Else
                        Return True
                    End If
                Else
                    ' Uses a message box, not a balloon, because there is no single input control
                    ' to anchor a tip to.
                    MessageBox.Show("Select atleast one user/group account.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return False
                End If
            Else
                ShowToolTip("Profile name cannot be empty.", _
                           txtProfileName, _
                           strTitle:="NTFS Security Auditor", _
                           TipIcon:=ToolTipIcon.Warning)
                ShowToolTip("Profile name cannot be empty.", _
                           txtProfileName, _
                           strTitle:="NTFS Security Auditor", _
                           TipIcon:=ToolTipIcon.Warning)
                Return False
            End If

        Catch ex As Exception
        Finally
            ' Runs on every exit, including the Return statements above, so the page is marked
            ' dirty whether validation passed or failed.
            IsDirty = True

        End Try

        ' Reached only when an exception was caught inside the Try, because every branch above
        ' returns.
        Return MyBase.Validate()

    End Function

    ''' <summary>
    ''' Looks for servers in varServers that have no "Enumeration-UserGroups" status row yet. It
    ''' gathers the credentials for each one's domain and passes each server to the enumeration COM
    ''' object. Dictionary keys carry an optional "Domain\" prefix, and values are server names.
    ''' </summary>
    Public Function Collect(ByRef varServers As Dictionary(Of String, String), _
                            ByVal AppDatapath As String, _
                            ByVal ErrorLogFilePath As String) As Boolean

        ' Three parallel arrays that share one index: server name, user name and password for the
        ' same pending server.
        Dim strServer() As String = Nothing
        Dim strComputerUserName() As String = Nothing
        Dim strComputerPwd() As String = Nothing

        ' Starts at -1 so the first pending server grows the arrays to index 0. If it is still -1
        ' after the loop, nothing is pending. It is reused later as the loop index.
        Dim ctr As Short = -1
        Dim objOleDbConnect As Object = Nothing
        Dim objOleDbRecordSet As Object = Nothing

        Dim objSQLConnect As Object = Nothing
        Dim objSQLRecordSet As Object = Nothing
        Dim objStatusRecordSet As Object = Nothing
        Dim objErrorRecordSet As Object = Nothing

        Dim strEnumTable As String = String.Empty

        Try
            Collect = True

            Dim strKey As String = String.Empty
            Dim strServerName As String = String.Empty
            Dim strDomainName As String = String.Empty
            Dim strUserName As String = String.Empty
            Dim strPwd As String = String.Empty

            ' Status table name for each backend: SQL uses the prefixed name, and any other
            ' backend uses the MDB table.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                strEnumTable = "[Enumerationtblstatus]"
            Else
                strEnumTable = "[tblstatus]"
            End If

            For Each strKey In varServers.Keys
                strServerName = String.Empty
                ' The value is the server name. It is matched in the status table as "\\" plus
                ' that name.
                varServers.TryGetValue(strKey, strServerName)
                ' With MDB, the query runs against the enumeration file under AppPath. Otherwise
                ' it runs against a database named "NTFSSecurityAuditor-" plus this computer's
                ' name. A server counts as pending when no row comes back, and also when HasData
                ' fails, because HasData then returns False.
                If HasData("Select [ReportStatus] from " & strEnumTable & " where [Src] = " & DomainScanFunctions.Quotes("\\" & strServerName) & " And [ReportName] = " & DomainScanFunctions.Quotes("Enumeration-UserGroups"), IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, IO.Path.Combine(UserProfInfoObject.AppPath, ENUMERATION), "NTFSSecurityAuditor-" & My.Computer.Name)) = False Then
                    ' ReDim Preserve grows each array by one and keeps earlier entries. Example:
                    ' with two pending servers, ctr goes 0 then 1 and each array ends with two
                    ' elements.
                    ctr += 1
                    ReDim Preserve strServer(ctr) '= server from which we need to gather the data.
                    ReDim Preserve strComputerUserName(ctr) 'User name of the System
                    ReDim Preserve strComputerPwd(ctr)  'Pwd of the System
                    strServer(ctr) = strServerName
                    strUserName = String.Empty
                    strPwd = String.Empty
                    strDomainName = String.Empty
                    ' The domain is the key text before the first backslash. Example: key
                    ' "CORP\FS01" gives "CORP". A key with no backslash leaves the domain empty.
                    If InStr(strKey, "\") <> 0 Then
                        strDomainName = Mid(strKey, 1, InStr(strKey, "\") - 1)
                    End If
                    ' Fills strUserName and strPwd with the stored credentials for that domain.
                    ' They were reset just above so one server's credentials cannot carry over to
                    ' the next.
                    ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strUserName, strPwd)
                    strComputerUserName(ctr) = strUserName
                    strComputerPwd(ctr) = strPwd
                End If
            Next

            ' No pending servers, so creating the COM object and opening recordsets is skipped
            ' entirely.
            If ctr = -1 Then
                GoTo CLEAN_EXIT
            End If

            ' Late-bound COM enumerator. Interactive mode, the error log name and MDB mode are set
            ' before any backend-specific setup.
            objSQLConnect = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            With objSQLConnect
                .bstrInteractive = "Y"
                .ErrorLogFileName = UserProfInfoObject.ErrorLogFileName
                .IsMDB = True
            End With

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                ' Each "where 1=2" query returns no rows but the table's columns, giving empty
                ' recordsets for accounts, status and errors. The same connection variable is
                ' passed to all three. If any one fails, the function exits before enumerating.
                If mGlob.GetSQLRecordSet(objOleDbConnect, objOleDbRecordSet, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblAllAccounts] where 1=2") = False Then
                    Exit Function
                End If
                If mGlob.GetSQLRecordSet(objOleDbConnect, objStatusRecordSet, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblStatus] where 1=2") = False Then
                    Exit Function
                End If
                If mGlob.GetSQLRecordSet(objOleDbConnect, objErrorRecordSet, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [EnumerationtblError] where 1=2") = False Then
                    Exit Function
                End If
                ' Switches the enumerator off MDB mode and hands it the three SQL recordsets
                ' opened above.
                With objSQLConnect
                    .IsMDB = False
                    .rsSQLConnct = objOleDbRecordSet
                    .rsStatus = objStatusRecordSet
                    .rsErrorInfo = objErrorRecordSet
                End With
            Else
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    'Passing database name
                    objSQLConnect.IsMDB = True
                End If
            End If


            ' One enumeration call per pending server, using the same report name that the status
            ' query above filters on and that server's domain credentials.
            For ctr = 0 To UBound(strServer)
                objSQLConnect.EnumerateObjectsEx(strServer(ctr), "Enumeration-UserGroups", IO.Path.Combine(UserProfInfoObject.AppPath, ENUMERATION), strComputerUserName(ctr), strComputerPwd(ctr))
            Next


CLEAN_EXIT:

        Catch ex As Exception
            ' Logs with the generic Err object. Servers not yet reached in the loop are not
            ' enumerated after an exception.
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "Collect", String.Empty)
        Finally
            objSQLConnect = Nothing
            strServer = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns True when the query yields at least one row in the Jet MDB file at AStr_DbFullName.
    ''' On success, control falls through into the cleanup label. On error, ErrHandler logs and then
    ''' resumes into the same cleanup.
    ''' </summary>
    Public Function HasData_ls(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean

        On Error GoTo ErrHandler
        Dim ADOConnection As Object = CreateObject("ADODB.Connection")
        Dim ADORecordSet As Object = CreateObject("ADODB.Recordset")

        ' Opens the file directly with the Jet 4.0 OLE DB provider, whatever BackEndDatabase is
        ' set to.
        ADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullName)

        If ADOConnection.State Then
            ADORecordSet.Open(AStr_Query, ADOConnection, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockReadOnly)
            If ADORecordSet.State Then
                ' A forward-only read-only recordset is enough, because only EOF at open time is
                ' checked.
                HasData_ls = Not (ADORecordSet.EOF)
                ADORecordSet.Close()
            End If
            ADOConnection.Close()
        End If

        ADOConnection = Nothing
        ADORecordSet = Nothing

' Shared cleanup point for the normal path and the error path.
ErrorHandler:
        mGlob.CloseRecordset(ADORecordSet, True)
        mGlob.CloseConnection(ADOConnection)
        Exit Function

' Logs under the name "HasData", so entries from this method and from HasData look the same in the
' log.
ErrHandler:
        WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "HasData", String.Empty)
        Resume ErrorHandler

    End Function

    ''' <summary>
    ''' Returns True when the query yields at least one row on the current backend. MDB treats
    ''' AStr_DbFullName as a file path for Jet. SQL passes it to OpenDBConnectionEx as a database
    ''' name. Any other backend, a failure to open, or an exception gives False.
    ''' </summary>
    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean

        Dim blnHasData As Boolean = False
        Dim ADOConnection As Object = Nothing
        Dim ADORecordSet As Object = Nothing

        Try

            ' The MDB branch creates its own ADO objects and closes them through mGlob before the
            ' Finally runs.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                ADOConnection = CreateObject("ADODB.Connection")
                ADORecordSet = CreateObject("ADODB.Recordset")
                ADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullName)

                If ADOConnection.State Then

                    ADORecordSet.Open(AStr_Query, ADOConnection, ScanConstants.CursorTypeEnum.adOpenForwardOnly, ScanConstants.LockTypeEnum.adLockReadOnly)
                    If ADORecordSet.State Then
                        blnHasData = Not (ADORecordSet.EOF)
                        ADORecordSet.Close()
                    End If

                    ADOConnection.Close()

                End If

                Call mGlob.CloseRecordset(ADORecordSet, True)
                Call mGlob.CloseConnection(ADOConnection)

            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

                ' Under SQL, opening and closing go through the mGlob Ex helpers, and the Finally
                ' calls the close helpers again.
                If mGlob.OpenDBConnectionEx(ADOConnection, AStr_DbFullName) Then
                    If mGlob.OpenRecordsetEx(ADOConnection, ADORecordSet, AStr_Query) Then
                        If ADORecordSet.State Then
                            blnHasData = Not (ADORecordSet.EOF)
                            Call mGlob.CloseRecordsetEx(ADORecordSet)
                        End If
                    End If
                    Call mGlob.CloseDBConnectionEx(ADOConnection)
                End If

            End If

        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "HasData", "")
        Finally
            ' Cleanup depends on the backend, matching how each branch above opened the
            ' connection.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ADOConnection = Nothing
                ADORecordSet = Nothing
            End If
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                mGlob.CloseRecordsetEx(ADORecordSet)
                mGlob.CloseDBConnectionEx(ADOConnection)
            End If
        End Try

        ' Stays False unless a recordset opened with a current row.
        Return blnHasData

    End Function

    ''' <summary>
    ''' Binds objgrdview to the accounts of one server from tblAllAccounts. strFilter, when not
    ''' empty, is placed inside IN ( ) as written, so the caller must pass a ready comma-separated
    ''' list of quoted account types. Only the filtered query sorts by account name.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_t(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)

        ' On Error Resume Next means a failed open or fill leaves the grid unbound, since
        ' DataSource is cleared before loading.
        On Error Resume Next
        Dim strSQL As String = String.Empty
        Dim OleDbDataAdapter1 As OleDb.OleDbDataAdapter
        Dim OleDbConnection1 As OleDb.OleDbConnection
        Dim SQLConn As SqlConnection
        Dim objDataSet As DataSet
        Dim objSQLDataAdapter As SqlDataAdapter

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If DomainScanFunctions.ISEmpty(strFilter) Then
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & DomainScanFunctions.Quotes("\\" & strServerName)
            Else
                ' In the MDB case, strDBName is the database file handed to OpenOLEDBConnection.
                ' In the SQL case, it is the database that qualifies the table as
                ' [db].dbo.[tblAllAccounts].
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & DomainScanFunctions.Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            If DomainScanFunctions.ISEmpty(strFilter) Then
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[tblAllAccounts] where [ServerName] = " & DomainScanFunctions.Quotes("\\" & strServerName)
            Else
                strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[tblAllAccounts] where [ServerName] = " & DomainScanFunctions.Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        OleDbConnection1 = Nothing
        OleDbDataAdapter1 = Nothing
        SQLConn = Nothing
        ' Unbinding first means the grid is empty unless a new fill succeeds.
        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' The DataSet table name "ResultTable" is used both to fill and to bind.
            If OpenOLEDBConnection(OleDbConnection1, strDBName) = True Then
                OleDbDataAdapter1 = New OleDb.OleDbDataAdapter(strSQL, OleDbConnection1)
                objDataSet = New DataSet
                OleDbDataAdapter1.Fill(objDataSet, "ResultTable")
                objgrdview.DataSource = objDataSet.Tables("ResultTable")
            End If
            CloseOLEDBConnection(OleDbConnection1)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            ' The connection opened here does not use strDBName. The SQL text itself names the
            ' database.
            If DomainScanFunctions.OpenSQLConnection(SQLConn, String.Empty, UserProfInfoObject.ErrorLogFileName) = True Then
                objSQLDataAdapter = New SqlDataAdapter(strSQL, SQLConn)
                objDataSet = New DataSet
                objSQLDataAdapter.Fill(objDataSet, "ResultTable")
                objgrdview.DataSource = objDataSet.Tables("ResultTable")
                objSQLDataAdapter = Nothing
            End If
            DomainScanFunctions.CloseSQLConnection(SQLConn, False, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Adds a grid row to the list view. Cell 0 becomes both the key and the text, cell 1 becomes
    ''' the Account Type sub-item, and cell 2 goes into that sub-item's Tag, the same layout
    ''' StoreSelectedAccounts reads back.
    ''' </summary>
    Private Sub AddSelectedRowsToListView(ByRef objListView As ListView, ByRef objRow As DataGridViewRow)

        Try
            ' A newly added item holds only its own text as SubItems(0), so the Else branch, which
            ' inserts the type at index 1, is the one normally taken.
            Dim objListViewItem As ListViewItem = objListView.Items.Add(objRow.Cells(0).Value.ToString, objRow.Cells(0).Value.ToString, "")

            If objListViewItem.SubItems.Count > 1 Then
                objListViewItem.SubItems(0).Text = (objRow.Cells(1).Value.ToString)
                objListViewItem.SubItems(0).Tag = (objRow.Cells(2).Value.ToString)
            Else

                ' Placed at index 1 so that it lines up with the second column, "Account Type",
                ' and with SubItems(1) in StoreSelectedAccounts.
                Dim objListViewSubItem As New ListViewItem.ListViewSubItem

                objListViewSubItem.Text = (objRow.Cells(1).Value.ToString)
                objListViewSubItem.Tag = (objRow.Cells(2).Value.ToString)
                objListViewItem.SubItems.Insert(1, objListViewSubItem)
            End If

        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "AddSelectedRowsToListView", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Tests whether an item with this key is already in the list. ListView key lookup ignores
    ''' case, so "corp\x" and "CORP\X" collide. An empty name, or any error under On Error Resume
    ''' Next, leaves the result False.
    ''' </summary>
    Public Function ListItemPresent(ByVal objListView As ListView, ByVal strAccountName As String) As Boolean

        On Error Resume Next
        Dim objlistViewItem As New ListViewItem()

        If Not DomainScanFunctions.ISEmpty(strAccountName) Then
            Err.Clear()

            ' Checks item keys (Name), not item text. Every add path in this class sets a key, so
            ' both match.
            If objListView.Items.ContainsKey(strAccountName) Then
                ListItemPresent = True
            End If

        End If

    End Function

    ''' <summary>
    ''' Removes by position. The index must be current, because later items shift down after each
    ''' removal.
    ''' </summary>
    Private Sub RemoveItemFromList(ByRef objListView As ListView, ByRef nIndex As Integer)
        objListView.Items.RemoveAt(nIndex)
    End Sub

    ''' <summary>
    ''' Removes the selected accounts and then reselects a neighbour, so the remove button can be
    ''' pressed again without clicking the list.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveAccntFromList.Click

        Dim nSelectedIndex As Integer = 0

        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                    For Each objItem As ListViewItem In lvwSelectedAccounts.SelectedItems
                        ' Remembers the index of the last removed item, so selection can land at
                        ' that position afterwards.
                        nSelectedIndex = objItem.Index
                        RemoveItemFromList(lvwSelectedAccounts, objItem.Index)
                    Next

                    If lvwSelectedAccounts.Items.Count > 0 Then
                        If Not nSelectedIndex = -1 Then
                            ' Selects the item that slid into the removed slot. If the removed
                            ' item was last, it selects the new last item. Example: with five
                            ' items, removing index 4 leaves four, and since 4 is not below 4,
                            ' index 3 is selected.
                            If nSelectedIndex < lvwSelectedAccounts.Items.Count Then
                                lvwSelectedAccounts.Items(nSelectedIndex).Selected = True
                            Else
                                lvwSelectedAccounts.Items(nSelectedIndex - 1).Selected = True
                            End If
                        Else
                            lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                        End If
                    End If

                End If
            End If
        Catch exp As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "cmdRemove_Click", String.Empty)
        End Try

    End Sub

    Public Overrides Sub Deactivate()

    End Sub

    ''' <summary>
    ''' Copies the list and profile name into UserProfInfoObject before the base save runs, so the
    ''' base class sees the current selection.
    ''' </summary>
    Public Overloads Overrides Sub Save()
        Call StoreSelectedAccounts()
        MyBase.Save()
    End Sub

    ''' <summary>
    ''' Adds a typed account after trimming and validating it, rejects duplicates, then refreshes
    ''' the remove button state and focus. Also called from the Enter key handler.
    ''' </summary>
    Private Sub cmdAddAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAccount.Click

        Dim strAccountName As String = String.Empty
        Dim bIsValid As Boolean

        Try

            ' An empty entry leaves bIsValid False, so it gets the same invalid-format message as
            ' a malformed name.
            strAccountName = Trim(txtSpecifyAccountName.Text)

            If Not String.IsNullOrEmpty(strAccountName) Then
                bIsValid = IsValidAccountName(strAccountName)
            End If

            If bIsValid Then
                If Not ListItemPresent(lvwSelectedAccounts, strAccountName) Then
                    ' The key is lower-cased and the text kept as typed. No Account Type sub-item
                    ' is added, so StoreSelectedAccounts stores an empty list for this account.
                    lvwSelectedAccounts.Items.Add(LCase(strAccountName), strAccountName, "")
                    txtSpecifyAccountName.Text = String.Empty
                Else
                    ShowToolTip(DomainScanFunctions.Quotes(strAccountName) & " already exists in the list.", _
                                txtSpecifyAccountName, _
                                strTitle:="NTFS Security Auditor", _
                                TipIcon:=ToolTipIcon.Info)
                    ShowToolTip(DomainScanFunctions.Quotes(strAccountName) & " already exists in the list.", _
                                txtSpecifyAccountName, _
                                strTitle:="NTFS Security Auditor", _
                                TipIcon:=ToolTipIcon.Info)
                End If
            Else
                ShowToolTip("Enter a valid account name in Domain Name\Account Name format.", _
                            txtSpecifyAccountName, _
                            strTitle:="NTFS Security Auditor", _
                            TipIcon:=ToolTipIcon.Info)
                ShowToolTip("Enter a valid account name in Domain Name\Account Name format.", _
                            txtSpecifyAccountName, _
                            strTitle:="NTFS Security Auditor", _
                            TipIcon:=ToolTipIcon.Info)
            End If

            ' Enables removal only when items exist, and selects the first one so the remove
            ' button has a target.
            If lvwSelectedAccounts.Items.Count > 0 Then
                cmdRemoveAccntFromList.Enabled = True
                lvwSelectedAccounts.Items(0).Selected = True
            Else
                cmdRemoveAccntFromList.Enabled = False
            End If

            ' Focus() on a disabled control would not take effect, so focus returns to the box
            ' only when it can accept input.
            If txtSpecifyAccountName.Enabled Then
                txtSpecifyAccountName.Focus()
            End If

        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "cmdAddAccount_Click", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Accepts only "Domain\Account" names. Example: "BUILTIN\Administrators" passes. "\Admins",
    ''' "CORP\", "CORP \x", "A\B\C", "CORP\.", "CORP\CORP" and names containing characters from
    ''' HasInvalidAccountNameChars are all rejected. Any exception yields False.
    ''' </summary>
    Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean

        Dim bIsValid As Boolean

        Try
            bIsValid = False

            Dim strName As String = Trim(strAccountName)
            ' IndexOf returns -1 when there is no backslash, which fails the "> 0" test below, as
            ' does a leading backslash at index 0.
            Dim nBackslashIndex As Short = strName.IndexOf("\")
            ' A backslash at the last position would leave an empty account part.
            If Not String.IsNullOrEmpty(strName) AndAlso nBackslashIndex > 0 AndAlso nBackslashIndex <> strName.Length - 1 Then

                Dim strdomainName As String = strName.Substring(0, nBackslashIndex)
                Dim strUserName As String = strName.Substring(nBackslashIndex + 1)

                ' Rejects spaces on either side of the backslash. Spaces at the outer ends were
                ' already removed by Trim.
                If Not strdomainName.EndsWith(Space(1)) AndAlso Not strUserName.StartsWith(Space(1)) Then

                    ' Rebuilds the name from the two parts. strUserName now holds the whole
                    ' "Domain\Account" string, not just the account.
                    strUserName = Trim(strdomainName) + "\" + Trim(strUserName)

                    ' The first and last backslash positions are equal only when exactly one
                    ' backslash is present.
                    If strUserName.IndexOf("\") = strUserName.LastIndexOf("\") Then

                        ' An account part of only "." is rejected.
                        If Not strUserName.Substring(strUserName.IndexOf("\") + 1) = "." Then

                            If Not HasInvalidAccountNameChars(strUserName) Then
                                ' The domain part before the backslash must differ from the
                                ' account part after it.
                                If Mid(strUserName, 1, InStr(1, strUserName, "\") - 1) <> Mid(strUserName, InStrRev(strUserName, "\") + 1) Then
                                    bIsValid = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "IsValidAccountNamer", String.Empty)
            bIsValid = False
        Finally
            ' Assigned in Finally so the function result is set on both the normal path and the
            ' exception path.
            IsValidAccountName = bIsValid
        End Try

    End Function

    ''' <summary>
    ''' True when the name contains any of the 15 characters listed below. The backslash is not
    ''' among them, because it separates domain from account. Starts as False, so an exception also
    ''' yields False.
    ''' </summary>
    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        Try
            HasInvalidAccountNameChars = False
            If strAccountName.IndexOfAny(New Char() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c}) = -1 Then
                HasInvalidAccountNameChars = False
            Else
                HasInvalidAccountNameChars = True
            End If
        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "HasInvalidAccountNameChars", String.Empty)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the profile's selection from the list view: the trimmed profile name, then one
    ''' entry per account text. The value list is [type, tag] when an Account Type sub-item exists,
    ''' and empty otherwise.
    ''' </summary>
    Public Sub StoreSelectedAccounts()
        Try
            UserProfInfoObject.ProfileName = txtProfileName.Text.Trim
            ' Cleared first so accounts removed from the list do not survive in the profile.
            UserProfInfoObject.SelectedUserAccounts.Clear()

            If lvwSelectedAccounts.Items.Count > 0 Then
                For Each listItem As ListViewItem In lvwSelectedAccounts.Items
                    ' Keys are item text. When two items share a text, only the first one is
                    ' stored.
                    If Not UserProfInfoObject.SelectedUserAccounts.ContainsKey(listItem.Text) Then
                        If listItem.SubItems.Count > 1 Then
                            Dim strTempArray As New List(Of String)
                            strTempArray.Add(listItem.SubItems(1).Text)
                            ' The Tag holds the domain or server stored by whichever path added
                            ' the item.
                            strTempArray.Add(listItem.SubItems(1).Tag)
                            UserProfInfoObject.SelectedUserAccounts.Add(listItem.Text, strTempArray)
                            strTempArray = Nothing
                        Else
                            ' Typed entries from cmdAddAccount_Click have no type sub-item and end
                            ' up here with an empty list.
                            Dim strTempArray As New List(Of String)
                            UserProfInfoObject.SelectedUserAccounts.Add(listItem.Text, strTempArray)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "StoreSelectedAccounts", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the two-column details view. It is called from the constructor and again from Load
    ''' in mode 1.
    ''' </summary>
    Public Sub InitializeItems()

        ' Sorting is ascending, so item indexes follow alphabetical order rather than the order of
        ' insertion.
        lvwSelectedAccounts.Sorting = SortOrder.Ascending
        lvwSelectedAccounts.Sort()
        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = View.Details
        ' Clears the columns before adding them, so repeated calls do not stack extra columns.
        lvwSelectedAccounts.Columns.Clear()
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")
        ' Splits the list width 60/40 between name and type. The value passes through the VB6
        ' twips conversion and back to pixels before being assigned.
        lvwSelectedAccounts.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6)
        lvwSelectedAccounts.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4)

    End Sub

    ''' <summary>
    ''' Returns the row count of strTableName, optionally filtered by strCondition, which is
    ''' appended after WHERE as raw SQL. It returns 0 when no connection opens and -1 after an
    ''' error. Both paths end at ErrorHandler, which closes anything still referenced.
    ''' </summary>
    Public Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, Optional ByVal strCondition As String = "") As Integer
        On Error GoTo ErrHandler

        Dim rst As Object = Nothing
        Dim cnn As Object = Nothing
        Dim bIsConnOpen As Boolean = False
        Dim bIsRstOpen As Boolean = False
        Dim nCount As Integer = 0

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            bIsConnOpen = mGlob.OpenConnection(cnn, strDatabase)
        Else
            bIsConnOpen = mGlob.OpenDBConnectionEx(cnn, strDatabase)
        End If

        If bIsConnOpen Then
            ' Count(*) yields a single row, so one read of Field1 gives the total.
            rst = cnn.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
            If Not rst Is Nothing Then
                If rst.State Then
                    If Not rst.EOF Then
                        nCount = rst("Field1").Value
                    End If

                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(rst, True)
                    Else
                        mGlob.CloseRecordsetEx(rst)
                    End If
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(cnn)
            Else
                mGlob.CloseDBConnectionEx(cnn)
            End If

        End If
' Shared exit: the count is returned here, after the normal path or after ErrHandler set it to -1.
ErrorHandler:
        GetRecordCount = nCount
        If Not cnn Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(cnn)
            Else
                mGlob.CloseDBConnectionEx(cnn)
            End If
        End If

        If Not rst Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rst, True)
            Else
                mGlob.CloseRecordsetEx(rst)
            End If
        End If
        Exit Function

ErrHandler:
        'User defined error handler
        If Not DomainScanFunctions.ISEmpty(UserProfInfoObject.ErrorLogFileName) Then
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetRecordCount", Nothing)
        End If
        ' -1 marks failure, separate from a real count of 0.
        nCount = -1
        Resume ErrorHandler

    End Function

    ''' <summary>
    ''' Counts saved profiles with this exact name through an ADO Command parameter, so the name is
    ''' never placed into the SQL text. Returns -1 on error. The Finally closes the recordset and
    ''' connection with the helpers that match the backend.
    ''' </summary>
    Private Function GetProfileRecordCount(ByVal strTableName As String, ByVal strDatabase As String, ByVal strProfileName As String) As Integer

        Dim cnn As Object = Nothing
        Dim cmd As Object = Nothing
        Dim rst As Object = Nothing
        Dim bIsConnOpen As Boolean = False
        Dim nCount As Integer = 0

        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                bIsConnOpen = mGlob.OpenConnection(cnn, strDatabase)
            Else
                bIsConnOpen = mGlob.OpenDBConnectionEx(cnn, strDatabase)
            End If

            If bIsConnOpen Then
                cmd = CreateObject("ADODB.Command")
                cmd.ActiveConnection = cnn
                ' The parameter size is at least 1, so an empty profile name still gets a positive
                ' length for the variable-length string parameter.
                cmd.CommandText = "Select distinct count(*) as Field1 from " & strTableName & " Where [Profile Name] = ?"
                '202 = adVarWChar, 1 = adParamInput
                cmd.Parameters.Append(cmd.CreateParameter("ProfileName", 202, 1, Math.Max(1, strProfileName.Length), strProfileName))
                rst = cmd.Execute()
                If Not rst Is Nothing Then
                    If rst.State Then
                        If Not rst.EOF Then
                            nCount = rst("Field1").Value
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            If Not DomainScanFunctions.ISEmpty(UserProfInfoObject.ErrorLogFileName) Then
                WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetProfileRecordCount", Nothing)
            End If
            ' The caller IsSavedProfileExists treats this -1 as "exists", because it is not 0.
            nCount = -1
        Finally
            If Not rst Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(rst, True)
                Else
                    mGlob.CloseRecordsetEx(rst)
                End If
            End If
            cmd = Nothing
            If Not cnn Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(cnn)
                Else
                    mGlob.CloseDBConnectionEx(cnn)
                End If
            End If
        End Try

        Return nCount

    End Function

    ''' <summary>
    ''' Picks the saved-profiles table name for the backend and reports a profile as existing
    ''' whenever the count is not 0.
    ''' </summary>
    Private Function IsSavedProfileExists(ByVal strDbPath As String, ByVal strProfileName As String) As Boolean

        Dim strTableName As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                strTableName = "[tblUserSavedProfiles]"
            Else
                strTableName = "[SCPRUSERtblUserSavedProfiles]"
            End If

            ' Example: a count of 1 gives True, and a count of 0 gives False. A -1 error result
            ' also gives True.
            If Not GetProfileRecordCount(strTableName, strDbPath, strProfileName) = 0 Then
                IsSavedProfileExists = True
            Else
                IsSavedProfileExists = False
            End If

        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "IsSavedProfileExists", Nothing)
        End Try

    End Function

    ''' <summary>
    ''' In mode 1, rebuilds the list from UserProfInfoObject and locks the profile name. Otherwise
    ''' the list is left as it is. The base Load runs in both cases.
    ''' </summary>
    Public Overrides Sub Load()

        Try

            ' Mode 1 is the same value that makes Validate skip the duplicate-name check.
            If UserProfInfoObject.OperationMode = 1 Then

                InitializeItems()

                lvwSelectedAccounts.Items.Clear()

                ' Each stored value list supplies the Account Type text and the Tag, which is the
                ' shape StoreSelectedAccounts writes.
                For Each strTempAccountName As String In UserProfInfoObject.SelectedUserAccounts.Keys
                    Dim strTempArray As New List(Of String)
                    UserProfInfoObject.SelectedUserAccounts.TryGetValue(strTempAccountName, strTempArray)
                    LoadSelectedItems(lvwSelectedAccounts, strTempAccountName, strTempArray)
                Next


                ' A read-only TextBox takes the grey control colour by default, so BackColor is
                ' set back to white.
                txtProfileName.ReadOnly = True
                txtProfileName.BackColor = Color.White
                txtProfileName.Text = UserProfInfoObject.ProfileName
            End If

            MyBase.Load()

        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "Load", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one stored account unless its key is already listed. Index 0 of the list becomes the
    ''' Account Type text and index 1 its Tag. A Nothing or short list leaves those parts empty.
    ''' </summary>
    Public Sub LoadSelectedItems(ByRef objlistview As ListView, ByRef strAccountName As String, ByVal strAccounType As List(Of String))

        Dim objListViewItem As New ListViewItem

        Try
            ' Uses the account name as both key and text, so later duplicate checks match it.
            If Not ListItemPresent(objlistview, strAccountName) Then
                objListViewItem = objlistview.Items.Add(strAccountName, strAccountName, "")

                ' A new item has one sub-item, so the Else branch, which inserts at index 1, is
                ' the usual path.
                If objListViewItem.SubItems.Count > 1 Then
                    If strAccounType IsNot Nothing Then
                        If strAccounType.Count > 0 Then
                            objListViewItem.SubItems(0).Text = strAccounType(0).ToString()
                            If strAccounType.Count >= 2 Then
                                objListViewItem.SubItems(0).Tag = strAccounType(1).ToString()
                            End If
                        End If
                    End If
                Else
                    ' Inserted even when the list is empty, so every reloaded item has a second
                    ' column for StoreSelectedAccounts.
                    Dim objListViewSubItem As New ListViewItem.ListViewSubItem
                    If strAccounType IsNot Nothing Then
                        If strAccounType.Count > 0 Then
                            objListViewSubItem.Text = strAccounType(0).ToString()
                            If strAccounType.Count >= 2 Then
                                objListViewSubItem.Tag = strAccounType(1).ToString()
                            End If
                        End If
                    End If
                    objListViewItem.SubItems.Insert(1, objListViewSubItem)
                    objListViewSubItem = Nothing
                End If
            End If

        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadSelectedItems", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Lets Enter in the account box act like the Add button. The Focused check limits it to keys
    ''' typed into this box.
    ''' </summary>
    Private Sub txtSpecifyAccountName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSpecifyAccountName.KeyDown

        Try
            If e.KeyCode = Keys.Enter Then
                If txtSpecifyAccountName.Focused Then
                    cmdAddAccount_Click(New Object(), New EventArgs())
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "txtSpecifyAccountName_KeyDown", Nothing)
        End Try

    End Sub

    Private Sub txtFind_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then
            End If
        Catch ex As Exception
            WriteToLogFile(UserProfInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "txtFind_KeyDown", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the account browse dialog modally. On OK, it walks the dialog's server tree and adds
    ''' the checked accounts. The dialog is disposed after use.
    ''' </summary>
    Private Sub cmdBrowse_Click_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click

        Dim objfrmAccLoadDlg As New frmAccLoadDlg
        Dim dlgreturm As New DialogResult
        Try
            dlgreturm = objfrmAccLoadDlg.ShowDialog()
            If dlgreturm = DialogResult.OK Then
                ' Cancelled is False, so checked nodes are actually added.
                CollectSelectedUsers(objfrmAccLoadDlg.tvwUserListServers, False, False)
            End If
            objfrmAccLoadDlg.Dispose()
            objfrmAccLoadDlg = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdBrowse_Click_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Walks the top-level nodes of the tree. A node counts when its ImageKey is "checked1", its
    ''' Tag is not "server" or "scanserver", and its Tag starts with the marker prefix. Each node's
    ''' subtree is then searched recursively.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim strFolderName As String = String.Empty
        Dim strshareName As String = String.Empty
        Dim nodeShare As TreeNode
        Dim blnIsItemChecked As Boolean = False
        Dim strSharePath As String = String.Empty
        Dim nShareListIndex As Integer = 0

        Try

            For Each nodeShare In trvShareFolder.Nodes
                ' Tag is compared to strings through late binding, so a node with no Tag never
                ' matches "server" and moves on to the marker test.
                If (Not nodeShare Is Nothing) And (nodeShare.ImageKey = "checked1") And Not (nodeShare.Tag = "server" Or nodeShare.Tag = "scanserver") Then
                    strFolderName = nodeShare.Tag
                End If

                If (nodeShare.ImageKey = "checked1") And Not (nodeShare.Tag = "server" Or nodeShare.Tag = "scanserver") Then
                    strSharePath = nodeShare.Tag
                    ' The Account Type is the Tag with the marker text removed and trimmed.
                    strshareName = If(strSharePath, String.Empty).Replace("*$^&@", "").Trim

                    ' Top-level accounts are added with an empty domain, because they have no
                    ' parent node.
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strSharePath) AndAlso strSharePath.StartsWith("*$^&@") Then
                        AddCollectedUsersToListview(lvwSelectedAccounts, nodeShare.Text, strshareName, "")
                    End If
                End If

                ' Searches every top-level node's children, whether or not the node itself was
                ' added.
                Call SearchSharesSubNodesUsers(nodeShare, blnIsCanelled, blnCollect)

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedUsers")
        End Try

    End Sub

    ''' <summary>
    ''' Recursive version of the walk in CollectSelectedUsers. It checks PresentNode and then each
    ''' child, adding matches with the parent node's text as the domain Tag. Every child is then
    ''' searched again as its own PresentNode.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim strShareFolder As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim nodeShare As TreeNode
        Dim blnIsItemChecked As Boolean = False
        Dim strSharePath As String = String.Empty
        Dim nShareListIndex As Integer = 0

        Try

            ' Uses the same match rule as CollectSelectedUsers: checked image, Tag not a server
            ' marker.
            If (Not PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strShareFolder = PresentNode.Tag
            End If

            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharePath = PresentNode.Tag
            End If

            ' With no match, strSharePath is empty, so nothing is added for this node below.
            strShareName = If(strSharePath, String.Empty).Replace("*$^&@", "").Trim

            ' Requires Parent here, because the domain Tag comes from the parent node's text.
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharePath) AndAlso strSharePath.StartsWith("*$^&@") Then
                AddCollectedUsersToListview(lvwSelectedAccounts, PresentNode.Text, strShareName, PresentNode.Parent.Text)
            End If

            ' The recursive call below re-examines each child as PresentNode, so matching children
            ' are tested twice. The duplicate check in AddCollectedUsersToListview keeps them from
            ' being listed twice.
            If PresentNode.Nodes.Count > 0 Then
                For Each nodeShare In PresentNode.Nodes
                    If Not nodeShare Is Nothing Then
                        strShareFolder = String.Empty
                        strShareFolder = nodeShare.Tag
                        strSharePath = String.Empty
                        If (nodeShare.ImageKey = "checked1") And Not (nodeShare.Tag = "server" Or nodeShare.Tag = "scanserver") Then
                            strSharePath = nodeShare.Tag
                            strShareName = If(strSharePath, String.Empty).Replace("*$^&@", "").Trim
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharePath) AndAlso strSharePath.StartsWith("*$^&@") Then
                                AddCollectedUsersToListview(lvwSelectedAccounts, nodeShare.Text, strShareName, nodeShare.Parent.Text)
                            End If
                        End If
                    End If
                    ' Recurses into every child, whether it matched or not, so checked accounts
                    ' are found at any depth.
                    Call SearchSharesSubNodesUsers(nodeShare, blnIsCancelled, blnCollect)

                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try

    End Sub

    ''' <summary>
    ''' Adds a tree-picked account to lvwSelectedAccounts unless its key is already present, then
    ''' selects the last item in the list.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef objlistview As ListView, ByRef strAccountName As String, ByRef strAccounType As String, ByVal strDomain As String)

        Try
            ' Checks and adds against lvwSelectedAccounts directly, not the objlistview argument.
            If Not ListItemPresent(lvwSelectedAccounts, strAccountName) Then
                AddCollectedUsersToListview2(lvwSelectedAccounts, strAccountName, strAccounType, strDomain)
                ' Selects by the last index. Because the list sorts ascending, this is the
                ' alphabetically last item.
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedUsersToListview")
        End Try

    End Sub

    ''' <summary>
    ''' Adds an item whose key and text are the account name, with an Account Type sub-item whose
    ''' Tag holds the domain, which StoreSelectedAccounts later saves as the second value.
    ''' </summary>
    Private Sub AddCollectedUsersToListview2(ByRef objlistview As ListView, ByVal strAccountName As String, ByVal strAccounType As String, ByVal strDomain As String)
        Dim objListViewItem As ListViewItem

        ' A new item starts with only SubItems(0), its own text, so the Else branch below normally
        ' runs.
        objListViewItem = objlistview.Items.Add(strAccountName, strAccountName, "")

        If objListViewItem.SubItems.Count > 1 Then
            objListViewItem.SubItems(0).Text = strAccounType
            ' Tag carries the domain. Top-level picks from CollectSelectedUsers pass an empty
            ' string here.
            objListViewItem.SubItems(0).Tag = strDomain
        Else
            Dim objListViewSubItem As New ListViewItem.ListViewSubItem
            objListViewSubItem.Text = strAccounType
            objListViewSubItem.Tag = strDomain
            objListViewItem.SubItems.Insert(1, objListViewSubItem)
        End If
    End Sub


    Private Sub lblSelectedAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSelectedAccounts.Click

    End Sub

    Private Sub txtSpecifyAccountName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSpecifyAccountName.TextChanged

    End Sub
End Class
End Namespace
