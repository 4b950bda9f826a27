' Part of the power search wizard form that collects shared folders for permission reports and
' checks whether their hosts still need enumeration. The two click handlers fill _searchInfo, show
' a selection dialog and pass its tree to CollectSelectedShares. ProcessServerShareInput or
' ProcessSpecicUserShareInput then read the host names stored for a task with LoadHostNames and
' ask NeedsEnumeration whether any host lacks a status row. If one does, they call
' EnumerateShareFolders. Every database routine branches on ADConnectionManager.BackEndDatabase:
' Access goes through late-bound ADODB objects with unprefixed tables, and SQL Server goes through
' DatabaseHelper with table names prefixed by GetTableResName. The routines share _sharedFolders,
' lvwFolders and the report key fields.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends each distinct, non-empty "Host Name" of tblHostsListForObjectEnum rows whose
    ''' TaskName equals strTaskName to arrData, which the caller owns. Names already in the list are
    ''' kept and not repeated. If the connection fails, arrData is left unchanged.
    ''' </summary>
    Private Sub LoadHostNames(ByVal strTaskName As String, ByRef arrData As List(Of String))
        Dim i As Object
        Dim rs As Object
        Dim strHostName As String
        Dim IsSuccess As Boolean
        Dim IsExist As Boolean
        Dim strtableName As String
        rs = Nothing
        i = Nothing
        IsSuccess = False
        IsExist = False
        strtableName = String.Empty
        ' The connection object is created here only for Access; on SQL Server it is passed ByRef
        ' to OpenDBConnectionEx. If neither back end matches, IsSuccess stays False and nothing is
        ' read.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            i = CreateObject("ADODB.Connection")
            IsSuccess = NTFSAuditorCommon.mGlob.OpenConnection(i, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            IsSuccess = DatabaseHelper.OpenDBConnectionEx(i, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            ' SQL Server tables carry a per-resource prefix that is glued in front of the table
            ' name below; Access uses the bare name.
            strtableName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If
        If (IsSuccess) Then
            If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                rs = CreateObject("ADODB.Recordset")
                IsExist = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName), i, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
                IsExist = mGlob.OpenRecordsetEx(i, rs, "Select * from [" & strtableName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName))
            End If

            If (IsExist) Then
                Do While Not rs.eof

                    strHostName = String.Empty
                    ' Late-bound field access works here only because Option Strict is Off; a null
                    ' field would reach ISEmpty rather than the list.
                    strHostName = rs("Host Name").value
                    If Not DatabaseHelper.ISEmpty(strHostName) Then
                        If Not arrData.Contains(strHostName) Then
                            arrData.Add(strHostName)
                        End If
                    End If

                    rs.MoveNext()
                Loop
                ' Close with the helper that matches how the recordset was opened, then close the
                ' connection likewise, so neither back end leaks an open handle.
                If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(rs)
                End If
            End If
            If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                NTFSAuditorCommon.mGlob.CloseConnection(i)
            Else
                DatabaseHelper.CloseDBConnectionEx(i)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as one host in arrData has no tblStatus row for the report name taken
    ''' from strtask, and False for an empty list or when every host has a row. The report name is
    ''' the text after the first hyphen: "Reports-Enumeration-Shares" gives "Enumeration-Shares".
    ''' </summary>
    Private Function NeedsEnumeration(ByRef arrData As List(Of String), ByRef strtask As String, ByRef strConnection As String, ByVal strtableName As String) As Boolean
        Dim strHostName As String
        Dim Port As String
        Dim IsExist, IsChecked As Boolean
        Dim strQuery As String = String.Empty
        IsChecked = False
        Dim strReportNameS As String = Mid(strtask, InStr(strtask, "-") + 1)
        If (arrData.Count > 0) Then
            If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                ' Access databases hold unprefixed tables, so any prefix passed in is discarded
                ' before building the query.
                strtableName = String.Empty
            End If
            For Each strHostName In arrData
                ' The host is reduced to the part after the first backslash, so "DOM\SRV1" is
                ' looked up as Src "\\SRV1". Without a backslash the first character is dropped:
                ' "XSRV1" becomes "\\SRV1".
                If InStr(strHostName, "\") <> 0 Then
                    Port = Mid(strHostName, InStr(strHostName, "\") + 1)
                Else
                    Port = Mid(strHostName, 2)
                End If
                strQuery = "Select * from [" & strtableName & "tblStatus]where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & Port) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportNameS)
                IsExist = DatabaseHelper.HasData(strQuery, strConnection)
                If IsExist = False Then
                    IsChecked = True
                    ' Stops at the first missing host, because a single one is enough to require
                    ' enumeration.
                    Exit For
                End If
            Next
        End If
        Return IsChecked
    End Function

    ''' <summary>
    ''' Builds one IN list from all host names and adds each matching tblShares row to lvwFolders
    ''' through AddFolderItem, keeping its share path and domain. On Error Resume Next means a
    ''' failed open or read simply leaves the list with whatever was added so far.
    ''' </summary>
    Private Sub LoadSharesIntoListView(ByRef prmListView As ListView, ByRef prmConnection As String, ByRef prmSharedFoldersInfo As Collection, ByVal arrData As List(Of String), ByVal strtableName As String)
        On Error Resume Next
        Dim rs As Object
        Dim tmpConnection As Object
        Dim strServerNames As String
        Dim strName As String
        Dim data As String


        rs = Nothing
        tmpConnection = Nothing


        strServerNames = ""
        If Not arrData Is Nothing Then
            If arrData.Count > 0 Then
                For Each data In arrData
                    strName = data
                    ' Only the part after a backslash is used, so "DOM\A" and "B" become the list
                    ' entries "\\A" and "\\B", each wrapped by Quotes and followed by a comma.
                    If InStr(strName, "\") Then
                        strName = Mid(strName, InStr(strName, "\") + 1)
                    End If
                    strServerNames = strServerNames & NTFSAuditorCommon.mGlob.Quotes("\\" & strName) & ","
                Next
            End If
        End If
        ' An empty or missing host list gives a zero length, so no query is run. Otherwise the
        ' trailing comma is cut and the list is wrapped in parentheses, for example ("\\A","\\B").
        If Len(strServerNames) Then
            strServerNames = "(" & Strings.Left(strServerNames, Len(strServerNames) - 1) & ")"
            If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                tmpConnection = CreateObject("ADODB.Connection")

                If NTFSAuditorCommon.mGlob.OpenConnection(tmpConnection, prmConnection) Then
                    rs = CreateObject("ADODB.Recordset")
                    If NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from [tblShares] where [ServerName] in " & strServerNames, tmpConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                        Do While Not rs.EOF
                            AddFolderItem(lvwFolders, rs("Share Path").Value, _sharedFolders, rs("DomainName").value)
                            rs.MoveNext()
                        Loop
                        NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
                    End If
                    NTFSAuditorCommon.mGlob.CloseConnection(tmpConnection)
                End If
            ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
                If (DatabaseHelper.OpenDBConnectionEx(tmpConnection, prmConnection)) Then
                    If (mGlob.OpenRecordsetEx(tmpConnection, rs, "Select * from [" & strtableName & "tblShares] where [ServerName] in " & strServerNames)) Then
                        Do While Not rs.EOF
                            AddFolderItem(lvwFolders, rs("Share Path").Value, _sharedFolders, rs("DomainName").value)
                            rs.MoveNext()
                        Loop
                        DatabaseHelper.CloseRecordsetEx(rs)

                    End If
                    DatabaseHelper.CloseDBConnectionEx(tmpConnection)
                End If
            End If
        End If
        ' The first row is preselected so that buttons that depend on a selection have a target
        ' right away.
        If lvwFolders.Items.Count > 0 Then lvwFolders.Items(0).Selected = True
    End Sub

    ''' <summary>
    ''' Opens the enterprise tree dialog modally after setting _searchInfo for a shared-folder
    ''' permission search, then moves the checked shares into the form and runs the host input step
    ''' that matches the report. Report211, Report213, Report214 and Report222 get object type "1";
    ''' every other key gets "2".
    ''' </summary>
    Private Sub OnEnterpriseSharesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddServer.Click
        On Error Resume Next
        NTFSAuditorCommon.mGlob.IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _reportSelection.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _reportSelection.ReportKey
        _searchInfo.IsSearchReport = True
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        If ((_reportSelection.ReportKey = "Report213") Or (_reportSelection.ReportKey = "Report222") Or (_reportSelection.ReportKey = "Report211") Or (_reportSelection.ReportKey = "Report213") Or (_reportSelection.ReportKey = "Report214")) Then
            _searchInfo.EnumObjectType = CStr(1)
        Else
            _searchInfo.EnumObjectType = CStr(2)
        End If
        Dim frmEnterpriseWithShares As New DomainTreeForms.DomainTreeForm
        frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        frmEnterpriseWithShares.ShowDialog()
        ' The flag is True only when _sharedFolders exists and is empty; a collection that is
        ' Nothing yields False. It is computed after the dialog closes, so it reflects any change
        ' the dialog made.
        Dim bIsDomainNotSelected As Boolean = False


        If Not _sharedFolders Is Nothing AndAlso _sharedFolders.Count = 0 Then
            bIsDomainNotSelected = True
        Else
            bIsDomainNotSelected = False
        End If
        CollectSelectedShares(frmEnterpriseWithShares.tvwEnterprise, False, bIsDomainNotSelected)
        frmEnterpriseWithShares = Nothing
        ' Keys Report222 to Report225 go to the per-user path, which proceeds only for numbers
        ' above 220. All others go to the server path, which proceeds only below 220, so a key
        ' numbered exactly 220 passes neither gate.
        If Not IsInputFromProgram Then
            If ((_reportSelection.ReportKey = "Report222") Or (_reportSelection.ReportKey = "Report223") Or (_reportSelection.ReportKey = "Report224") Or (_reportSelection.ReportKey = "Report225")) Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If
        ' Cancel stays usable while the list has rows or any share is selected; Remove needs at
        ' least one row.
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or (DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders))
        cmdRemove.Enabled = (lvwFolders.Items.Count > 0)
        UpdateButtonStates()

    End Sub

    ''' <summary>
    ''' Shows the existing-share dialog with _searchInfo pointing at lvwFolders and the current task
    ''' name, then merges the dialog's tree back into the form. On a loaded search both the
    ''' temporary and search names are set to SearchReportName; otherwise only the temporary name is
    ''' set.
    ''' </summary>
    Private Sub OnShareSelectionClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim isDoubleServerCheck As Boolean = False
        Dim ExistingShareSelectionResult As DialogResult = Nothing
        On Error Resume Next
        _searchInfo.IsPermissionsReport = True
        _searchInfo.IsSearchReport = True
        _searchInfo.ReportID = _reportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _reportKey
        _searchInfo.IsSearchLoaded = IsSearchLoaded
        _searchInfo.ReferenceListView = lvwFolders
        If (IsSearchLoaded = True) Then
            _searchInfo.TempReportName = SearchReportName
            _searchInfo.SearchReportName = SearchReportName
        Else
            _searchInfo.TempReportName = TempReportName
        End If
        _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        With New frmShareFolderSelection
            .OBJReportInfo = _searchInfo
            ExistingShareSelectionResult = .ShowDialog()
            ' On OK the dialog's collection replaces _sharedFolders and the list is rebuilt from
            ' scratch, so the emptiness flag describes the new collection.
            If ExistingShareSelectionResult = Windows.Forms.DialogResult.OK Then
                _sharedFolders = .colSharedFoldersInfo
                lvwFolders.Items.Clear()
                If _sharedFolders.Count = 0 Then
                    isDoubleServerCheck = True
                Else
                    isDoubleServerCheck = False
                End If
                CollectSelectedShares(.ShareTree, False, isDoubleServerCheck)
            ElseIf ExistingShareSelectionResult = Windows.Forms.DialogResult.Cancel Then


                ' On Cancel the flag is taken from the collection held before the dialog. The tree
                ' is merged with the second argument True before the dialog's collection is
                ' adopted; swapping these steps would change the flag.
                If _sharedFolders.Count = 0 Then
                    isDoubleServerCheck = True
                Else
                    isDoubleServerCheck = False
                End If
                CollectSelectedShares(.ShareTree, True, isDoubleServerCheck)
                _sharedFolders = .colSharedFoldersInfo

            End If
        End With
    End Sub

    ''' <summary>
    ''' Applies to report keys numbered below 220. It reads the hosts stored under the report key
    ''' and, if any of them lacks an enumeration status, enumerates shares for the whole host list.
    ''' The wait cursor covers the database check and the enumeration.
    ''' </summary>
    Public Sub ProcessServerShareInput()
        Dim lngIndex As Short
        Dim strReportNameForFilter As String
        ' "Report213" becomes "213" and is converted implicitly to a Short, which is allowed
        ' because Option Strict is Off.
        strReportNameForFilter = Replace(_reportKey, "Report", "", 1, -1)
        lngIndex = strReportNameForFilter
        If lngIndex >= 220 Then Exit Sub

        Dim arrServer As List(Of String) = New List(Of String)
        LoadHostNames(_reportKey, arrServer)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The enumerator connection is the Access file name or the SQL database name, chosen by
        ' back end. The table prefix is always passed, and NeedsEnumeration drops it for Access.
        If NeedsEnumeration(arrServer, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator")) Then
            EnumerateShareFolders(arrServer)

        End If
        ' Button states are refreshed even when no enumeration ran, so the form reflects whatever
        ' CollectSelectedShares added.
        UpdateButtonStates()
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or (DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders))
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Counterpart of ProcessServerShareInput for report numbers above 220. It reads hosts under
    ''' the temporary task name, or under the search name when a saved search is loaded, and creates
    ''' _sharedFolders when it is missing so later code can count it.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()
        Dim lngIndex As Short

        If _sharedFolders Is Nothing Then
            _sharedFolders = New Collection
        End If

        Dim strReportNameForFilter As String
        strReportNameForFilter = Replace(_reportKey, "Report", "", 1, -1)
        lngIndex = strReportNameForFilter
        If lngIndex <= 220 Then Exit Sub

        Dim arrServer As List(Of String) = New List(Of String)
        If IsSearchLoaded = False Then
            LoadHostNames(TempReportName, arrServer)
        Else
            LoadHostNames(SearchReportName, arrServer)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If NeedsEnumeration(arrServer, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupHelpers.GObj_DataHandler.GetTableResName("Enumerator")) Then
            EnumerateShareFolders(arrServer)
        End If

        UpdateButtonStates()
        cmdCancel.Enabled = (lvwFolders.Items.Count > 0) Or (DatabaseHelper.IsAnySharedFolderSelectedInListview(lvwFolders))
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


    End Sub

    ''' <summary>
    ''' Binds objgrdview to a table holding the accounts enumerated for one server, followed by the
    ''' rows of the caller's dcQuery. strFilter must already be a comma-separated list of quoted
    ''' account types, for example 'User','Global Group'; when it is empty, all types are returned
    ''' unsorted.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView(ByVal dcQuery As String, ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            If DatabaseHelper.ISEmpty(strFilter) Then
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
            If DatabaseHelper.ISEmpty(strFilter) Then
                ' On SQL Server strDBName qualifies the table as database.dbo.table, while on
                ' Access it is the database opened by OpenOLEDBConnection.
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName)
            Else
                strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        Dim dbcon As OleDbConnection = Nothing
        Dim dadp As OleDbDataAdapter = Nothing
        Dim dAdminadp As OleDbDataAdapter = Nothing
        Dim oSqlDbCon As SqlConnection = Nothing
        ' The grid is unbound first, so a failed open leaves it empty rather than showing a
        ' previous server's accounts.
        objgrdview.DataSource = Nothing
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(dbcon, strDBName) = True Then
                dadp = New OleDbDataAdapter(strQuery, dbcon)
                dAdminadp = New OleDbDataAdapter(dcQuery, dbcon)
                Dim daTempDS As New DataSet
                ' Both adapters fill the same DataTable, so the dcQuery rows are appended after
                ' the account rows and the grid shows them together.
                dadp.Fill(daTempDS, "ResultTable")
                dAdminadp.Fill(daTempDS, "ResultTable")
                objgrdview.DataSource = daTempDS.Tables("ResultTable")
            End If
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(dbcon)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            If (DatabaseHelper.OpenSQLConnection(oSqlDbCon, "")) Then
                Dim sqladp As SqlDataAdapter
                Dim sqlAdminAdp As SqlDataAdapter
                sqladp = New SqlDataAdapter(strQuery, oSqlDbCon)
                sqlAdminAdp = New SqlDataAdapter(dcQuery, oSqlDbCon)
                Dim daTempDS As New DataSet
                sqladp.Fill(daTempDS, "ResultTable")
                sqlAdminAdp.Fill(daTempDS, "ResultTable")
                objgrdview.DataSource = daTempDS.Tables("ResultTable")
                sqladp = Nothing

            End If
            ' The connection is closed whether or not it opened. Errors anywhere in this routine
            ' are skipped by On Error Resume Next.
            DatabaseHelper.CloseSQLConnection(oSqlDbCon, False)
        End If
    End Sub

    Private Sub HandleNoOp(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Like NeedsEnumeration, but it checks every non-empty host as given, with no backslash
    ''' trimming, and adds each host without a tblStatus row to arrTobeSaved once. It returns True
    ''' if at least one was added. Hosts already in arrTobeSaved from earlier calls are kept and not
    ''' added again.
    ''' </summary>
    Private Function CollectUnprocessedHosts(ByVal arrData As List(Of String), ByRef strtask As String, ByRef strConnection As String, ByRef arrTobeSaved As List(Of String), ByVal strtableName As String) As Boolean
        Dim strHostName As String
        Dim IsExist, IsChecked As Boolean
        Dim strQuery As String = String.Empty
        Try
            IsChecked = False
            If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                strtableName = String.Empty
            End If
            ' The report name is the text after the first hyphen of strtask; with no hyphen InStr
            ' returns 0 and the whole string is used.
            Dim strReportNameS As String = Mid(strtask, InStr(strtask, "-") + 1)

            If (arrData.Count > 0) Then
                For Each strHostName In arrData
                    If Not String.IsNullOrEmpty(strHostName) Then
                        strQuery = "Select * from [" & strtableName & "tblStatus] where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strHostName) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strReportNameS)
                        IsExist = DatabaseHelper.HasData(strQuery, strConnection)

                        If IsExist = False Then
                            IsChecked = True
                            If Not String.IsNullOrEmpty(strHostName) Then
                                If arrTobeSaved.Contains(strHostName) = False Then
                                    arrTobeSaved.Add(strHostName)
                                End If
                            End If

                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' Any exception is logged through the Err object and the method returns whatever
            ' IsChecked held at that point, so hosts collected before the failure stay in
            ' arrTobeSaved.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "HostSelChangedForObjectEnumeration_Profile")
        End Try

        Return IsChecked
    End Function

    ''' <summary>
    ''' Points the shared data handler at the Reports resource and the user-groups enumeration tab.
    ''' When arrDomains is not empty, it makes sure the Enumerator store exists: the Access file
    ''' through CheckDb, or the SQL tables through CheckSQLDBTables. An empty list skips the check.
    ''' </summary>
    Private Sub PrepareEnumerationDb(ByVal arrDomains As List(Of String))
        Dim arrDBServers() As String
        Dim lngIndex As Short
        Dim objEnumerator As NTFSAuditorManager.Enumerator
        Dim strServerName, strport, strTempData As String

        strTempData = String.Empty
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objEnumerator = New NTFSAuditorManager.Enumerator
        objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        lngIndex = 0
        If arrDomains.Count > 0 Then
            ' The array is sized to the host count, and each entry takes the text after the first
            ' backslash, so "DOM\SRV" is stored as "SRV".
            ReDim arrDBServers(arrDomains.Count - 1)
        End If
        If arrDomains.Count > 0 Then
            For Each strServerName In arrDomains
                strTempData = strServerName
                strport = strTempData
                If InStr(strport, "\") Then strport = Mid(strport, InStr(strport, "\") + 1)
                arrDBServers(lngIndex) = strport
                lngIndex = lngIndex + 1
            Next


            If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        End If
        objEnumerator = Nothing
        arrDBServers = Nothing
    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of quoted account types from the three flags and trims the
    ''' trailing comma. With IsUser and IsGlobalGroup set, the list is 'User','Global Group'. The
    ''' 'Local Group ' entry keeps a space inside the quotes. The search is then reset through
    ''' OnSearchReset.
    ''' </summary>
    Private Sub BuildGroupTypeFilter(ByRef prmListView As ListView, ByRef arrData As List(Of String), ByRef strFilter As String, ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal IsGlobalGroup As Boolean)
        On Error Resume Next
        Dim strAccountTypes As String = ""
        If IsUser Then
            strAccountTypes &= "'User',"
        End If
        If IsLocalGroup Then
            strAccountTypes &= "'Local Group ',"
        End If
        If IsGlobalGroup Then
            strAccountTypes &= "'Global Group',"
        End If
        If Not DatabaseHelper.ISEmpty(strAccountTypes) Then
            strAccountTypes = Strings.Left(strAccountTypes, Len(strAccountTypes) - 1)
        End If
        OnSearchReset()
    End Sub


End Class
End Namespace
