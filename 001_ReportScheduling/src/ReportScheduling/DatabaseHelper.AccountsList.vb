Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Namespace ReportScheduling
Partial Module DatabaseHelper
#Region "Public Module Functions"

	''test purpose
	Public Sub LoadAllAccountsListToListView_test(ByRef objListView As ListView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)

		' Any failing statement is skipped rather than raised, so a bad field on one row does not
		' stop the loop. The Err.Clear inside the loop resets the error state after each row.
		On Error Resume Next

		Dim cnn As Object = Nothing
		Dim rs As Object = Nothing
		Dim sSQL As String
		Dim itmX As ListViewItem = Nothing

		' The server name gets a "\\" prefix, so "SRV1" matches stored rows holding "\\SRV1".
		' strFilter goes inside IN (...) unchanged, so it must already be a comma-separated list
		' of SQL literals. Only the filtered query has an ORDER BY.
		If ISEmpty(strFilter) Then
			sSQL = "Select * from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
		Else
			sSQL = "Select * from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
		End If

		cnn = CreateObject("ADODB.Connection")
		' The list is cleared before connecting, so a failed connection leaves it empty rather
		' than stale. BeginUpdate is paired with the EndUpdate at the end, which runs on every
		' path.
		objListView.Items.Clear()
		objListView.BeginUpdate()

		If OpenConnection(cnn, strDBName) = True Then
			rs = CreateObject("ADODB.Recordset")
			If OpenRecordSet(rs, sSQL, cnn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic) = True Then
				Do While Not rs.EOF
					' The item key is the lowercased account name and the text keeps the stored
					' case. ListItemPresent looks items up by the same lowercased key.
					itmX = objListView.Items.Add(LCase(rs("Account Name").Value), rs("Account Name").Value, "")
					' A newly added item holds one subitem, its own text, so the Insert branch is
					' what places Account Type in the second column.
					If itmX.SubItems.Count > 1 Then
						itmX.SubItems(1).Text = rs("Account Type").Value
					Else
						itmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, rs("Account Type").Value))
					End If
					Err.Clear()
					rs.MoveNext()
				Loop

				CloseRecordset(rs, True)
			End If

			CloseConnection(cnn)
		End If

		objListView.EndUpdate()

	End Sub


	''' <summary>
	''' Fills a grid with the accounts of one server. The back end picks both the table and the
	''' connection type. MDB reads tblAllAccounts over OLE DB. SQL reads
	''' [strDBName].dbo.[EnumerationtblAllAccounts] through SqlClient.
	''' </summary>
	Public Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)

		' If Fill or any binding step fails, the statement is skipped and the grid keeps the
		' Nothing source set below.
		On Error Resume Next

		Dim sSQL As String = String.Empty
		' If the back end is neither MDB nor SQL, sSQL stays empty and no connection is opened
		' further down.
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			If ISEmpty(strFilter) Then
				sSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
			Else
				sSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
			End If
		ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
			If ISEmpty(strFilter) Then
				sSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
			Else
				sSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
			End If
		End If

		Dim cnn As OleDbConnection = Nothing
		Dim dataAdap As OleDbDataAdapter = Nothing

		Dim cSQLcnn As SqlClient.SqlConnection = Nothing
		Dim sqlDataAdap As SqlClient.SqlDataAdapter = Nothing

		Dim sourceTable As DataSet
		' The source is cleared first, so any path that does not reach a successful Fill leaves
		' the grid empty.
		objgrdview.DataSource = Nothing

		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(cnn, strDBName) Then
				dataAdap = New OleDbDataAdapter(sSQL, cnn)
				sourceTable = New DataSet

				' The result table is named "ResultTable" so it can be fetched from the DataSet by
				' name on the next line.
				dataAdap.Fill(sourceTable, "ResultTable")
				objgrdview.DataSource = sourceTable.Tables("ResultTable")
			End If

			' Close is called whether or not the open succeeded.
			DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(cnn)
		ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
			' The connection is opened with an empty database name. The query reaches the right
			' database because the table name is qualified with strDBName.
			If OpenSQLConnection(cSQLcnn, "") Then
				sqlDataAdap = New SqlClient.SqlDataAdapter(sSQL, cSQLcnn)
				sourceTable = New DataSet

				sqlDataAdap.Fill(sourceTable, "ResultTable")
				objgrdview.DataSource = sourceTable.Tables("ResultTable")

				sqlDataAdap = Nothing
			End If

			CloseSQLConnection(cSQLcnn, False)
		End If

	End Sub

	''' <summary>
	''' Does the same work as the MDB branch above, but always over OLE DB and with DISTINCT.
	''' Duplicate name, type and server rows therefore appear once.
	''' </summary>
	Public Sub LoadAllAccountsListToListViewtt(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)

		On Error Resume Next

		Dim sSQL As String
		If ISEmpty(strFilter) Then
			sSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
		Else
			sSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
		End If

		Dim cnn As OleDbConnection = Nothing
		Dim dataAdap As OleDbDataAdapter = Nothing
		Dim sourceTable As DataSet
		objgrdview.DataSource = Nothing


		If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(cnn, strDBName) Then
			dataAdap = New OleDbDataAdapter(sSQL, cnn)
			sourceTable = New DataSet

			dataAdap.Fill(sourceTable, "ResultTable")
			objgrdview.DataSource = sourceTable.Tables("ResultTable")


		End If

		DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(cnn)


	End Sub

	''' <summary>
	''' Replaces the saved accounts for one report. All rows with the given ReportID are deleted,
	''' then one row is inserted per list item. Under SQL the table name is prefixed with
	''' strResName. With no error handler here, a failing insert raises to the caller.
	''' </summary>
	Public Sub SaveAccountsList(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String, ByVal strResName As String)

		Dim cnn As Object = Nothing
		Dim rs As Object = Nothing
		Dim boolConnectionEstablished As Boolean = False
		Dim I As Short
		Dim flgTransactionOK As Boolean = False

		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			' The delete runs before the insert connection opens. If that open fails, the old rows
			' are gone and no new rows are written.
			Zap("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))

			cnn = CreateObject("ADODB.Connection")
			boolConnectionEstablished = OpenConnection(cnn, strDBName)
		Else
			ZapSQLTable("[" & strResName & "tblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))
			boolConnectionEstablished = OpenDBConnectionEx(cnn, strDBName)
		End If

		If boolConnectionEstablished = True Then

			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				rs = CreateObject("ADODB.Recordset")
				' "where 1=2" matches no rows. The recordset only supplies the table's columns for
				' AddNew.
				flgTransactionOK = OpenRecordSet(rs, "Select * from [tblAccountsList] where 1=2", cnn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
			Else
				flgTransactionOK = NTFSAuditorCommon.mGlob.OpenRecordsetEx(cnn, rs, "Select * from [" & strResName & "tblAccountsList] where 1=2")
			End If

			If flgTransactionOK Then
				For I = 0 To objListView.Items.Count - 1
					rs.AddNew()
					' TaskName is written only when it is non-blank after trimming. Otherwise the
					' column keeps whatever the table gives a new row.
					If Not ISEmpty(Trim(strTaskName)) Then rs("TaskName").Value = strTaskName
					rs("ServerName").Value = strHostName
					' The item text is stored, with its original case, not the lowercased key.
					rs("Account Name").Value = objListView.Items.Item(I).Text
					rs("ReportID").Value = strReportID
					rs.Update()
				Next

				If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
					CloseRecordset(rs, True)
				Else
					CloseRecordsetEx(rs)
				End If
			End If

			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				CloseConnection(cnn)
			Else
				CloseDBConnectionEx(cnn)
			End If

		End If

		' These close calls sit outside the connection check, so objects created before a failed
		' open are also passed to the close helpers.
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			CloseRecordset(rs, True)
		Else
			CloseRecordsetEx(rs)
		End If


		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			CloseConnection(cnn)
		Else
			CloseDBConnectionEx(cnn)
		End If

	End Sub

	''' <summary>
	''' Items.Item with a string looks the item up by key, so the name is lowercased to match the
	''' keys set when loading. An empty name returns False at once. A missing key gives Nothing,
	''' which also yields False.
	''' </summary>
	Public Function ListItemPresent(ByRef objListView As ListView, ByRef strAccountName As String) As Boolean

		On Error Resume Next

		Dim itmListItem As ListViewItem

		If ISEmpty(strAccountName) Then Exit Function

		Err.Clear()
		itmListItem = objListView.Items.Item(LCase(strAccountName))
		If Err.Number = 0 And Not itmListItem Is Nothing Then ListItemPresent = True

	End Function

	''' <summary>
	''' Accepts a path only if all of these hold: it starts with "\\", does not end with "\", Occurs
	''' finds "\\" no more than once, none of the listed characters appear, and a "\" follows the
	''' server name. Example: "\\srv\share" passes because the search from position 3 finds "\" at
	''' 6. "\\srv" fails that search, and "\\srv\" fails the trailing check.
	''' </summary>
	Public Function IsValidUNCPath(ByRef strUncpath As String) As Boolean

		Dim strPath As String

		If ISEmpty(strUncpath) Then Exit Function
		strPath = strUncpath

		''check for double back slash at the start
		If Left(strPath, 2) <> "\\" Then Exit Function

		''check for back slash at the end
		If Right(strPath, 1) = "\" Then Exit Function

		''more than one double back slash occuring in the input path

		If Occurs(strPath, "\\") > 1 Then Exit Function

		' InStr returns a position. Under Option Strict Off any nonzero position converts to True,
		' so finding the character rejects the path.
		If InStr(strPath, "/") Then Exit Function

		If InStr(strPath, "[") Then Exit Function
		If InStr(strPath, "]") Then Exit Function
		If InStr(strPath, ":") Then Exit Function
		If InStr(strPath, "|") Then Exit Function
		If InStr(strPath, "<") Then Exit Function
		If InStr(strPath, ">") Then Exit Function
		If InStr(strPath, "+") Then Exit Function
		If InStr(strPath, ";") Then Exit Function
		If InStr(strPath, ",") Then Exit Function
		If InStr(strPath, "?") Then Exit Function
		If InStr(strPath, "*") Then Exit Function
		If InStr(strPath, "=") Then Exit Function

		''a back slash must be present from the third position on
		If InStr(3, strPath, "\") = 0 Then Exit Function

		IsValidUNCPath = True

	End Function

	''' <summary>
	''' Sets every item's check box to the same value, for example to select all or clear all.
	''' </summary>
	Public Sub ModifyListItemCheckState(ByRef objListView As ListView, ByRef blnSelect As Boolean)

		Dim I As Short

		For I = 0 To objListView.Items.Count - 1
			objListView.Items(I).Checked = blnSelect
		Next

	End Sub

	''' <summary>
	''' Opens the task's scheduled report rows ordered by report name and uses only the first row.
	''' Each optional output is written only when the caller passed a value other than Nothing, so
	''' an omitted argument means not requested.
	''' </summary>
	Public Sub GetScheduledReportUserAndShareListSelectionProperties(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, Optional ByRef vScheduledReportCategory As Object = Nothing, Optional ByRef vReportRequiresUsersListSelection As Object = Nothing, Optional ByRef vReportRequiresSharesListSelection As Object = Nothing)

		Dim cnn As Object = Nothing, rs As Object = Nothing
		Dim boolConnectionEstablished As Boolean = False
		Dim flgTransactionOK As Boolean = False
		Dim rptMgr As Object
		Dim lRptCategory As PowerExportForm.ReportCategory

		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			cnn = CreateObject("ADODB.Connection")
			boolConnectionEstablished = OpenConnection(cnn, strDBName)
		Else
			boolConnectionEstablished = OpenDBConnectionEx(cnn, strDBName)
		End If

		If boolConnectionEstablished = True Then
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				rs = CreateObject("ADODB.Recordset")
				flgTransactionOK = OpenRecordSet(rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]", cnn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
			Else
				flgTransactionOK = NTFSAuditorCommon.mGlob.OpenRecordsetEx(cnn, rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [" & strResName & "tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]")
			End If

			If flgTransactionOK Then ''and recordset is not empty

				If rs.EOF = False Then

					rptMgr = New NTFSAuditorManager.Reports
					lRptCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown
					' The category comes from the report name through the reports manager and
					' decides whether the list-selection questions are asked at all.
					lRptCategory = CType(rptMgr.GetReportCategoryIDForReport(rs("Report Name").Value), PowerExportForm.ReportCategory) ''get report id from report name

					If IsNothing(vScheduledReportCategory) = False Then vScheduledReportCategory = lRptCategory

					' Unknown reports and domain user resource reports get False for both
					' selection flags without asking the manager.
					If lRptCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown Or lRptCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
						If IsNothing(vReportRequiresUsersListSelection) = False Then vReportRequiresUsersListSelection = False
						If IsNothing(vReportRequiresSharesListSelection) = False Then vReportRequiresSharesListSelection = False
					Else
						If IsNothing(vReportRequiresUsersListSelection) = False Then
							vReportRequiresUsersListSelection = False
							vReportRequiresUsersListSelection = rptMgr.IsUsersListSelectionRequired(rs("Report Name").Value)
						End If

						If IsNothing(vReportRequiresSharesListSelection) = False Then
							vReportRequiresSharesListSelection = False
							vReportRequiresSharesListSelection = rptMgr.IsSharesListSelectionRequired(rs("Report Name").Value)
						End If
					End If
					rptMgr = Nothing

				End If

				If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
					CloseRecordset(rs, True)
				Else
					CloseRecordsetEx(rs)
				End If
			End If

			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				CloseConnection(cnn)
			Else
				CloseDBConnectionEx(cnn)
			End If

		End If

		' Releases the manager and repeats the closes outside the connection check, so objects
		' created before a failed open are also passed to the close helpers.
		rptMgr = Nothing

		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			CloseRecordset(rs, True)
		Else
			CloseRecordsetEx(rs)
		End If


		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			CloseConnection(cnn)
		Else
			CloseDBConnectionEx(cnn)
		End If

	End Sub

	''' <summary>
	''' Removes the node's children one at a time, always taking the first. The count check guards
	''' the first pass, because Nodes(0) on an empty collection would fail. The loop ends when
	''' FirstNode becomes Nothing.
	''' </summary>
	Public Sub ClearChildNodes(ByRef objTreeview As TreeView, ByRef RootNode As TreeNode)

		If RootNode Is Nothing Then Exit Sub

		If RootNode.GetNodeCount(False) > 0 Then
			Do
				objTreeview.Nodes.Remove(RootNode.Nodes(0))
			Loop Until RootNode.FirstNode Is Nothing
		End If

	End Sub

	''' <summary>
	''' The result is True whenever the list holds at least one item. The loop exits on its first
	''' pass, and no item's selected or checked state is read.
	''' </summary>
	Public Function IsAnySharedFolderSelectedInListview(ByVal objListView As ListView) As Boolean

		Dim I As Short

		IsAnySharedFolderSelectedInListview = False
		For I = 0 To objListView.Items.Count - 1
			IsAnySharedFolderSelectedInListview = True
			Exit For
		Next

	End Function

#End Region

End Module
End Namespace
