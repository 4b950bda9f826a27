' Lets the user pick, create or edit scan profiles and account profiles, and build an account list
' for a scheduled export report. When a scan profile is accepted, ValidateProfileAndStoreServers
' reads its computers and SaveHostsForObjectEnum writes them to tblHostsListForObjectEnum, keyed
' by report name and the "Reports-Enumeration-UserGroups" object type.
' LoadSelectedProfileForObjectEnum later reads those rows back to recover the profile name and
' host option. Database work branches on ADConnectionManager.BackEndDatabase: the MDB path uses
' ADODB or OleDb, and the SQL path uses the Ex helpers or SqlClient with a table-name prefix. In
' the MDB path the prefix is an empty string.
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.SqlClient
Imports System.Data.OleDb

Namespace ReportScheduling
    Partial Friend Class PowerExportForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Opens the scan profile dialog in create-new mode, passing the name of the current combo
        ''' entry and an empty report name. The dialog only opens when the combo has items and one
        ''' is selected.
        ''' </summary>
        Private Sub NewProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
            Dim strProfileName As String = String.Empty
            Dim strReportName As String = String.Empty
            Try
                If cboSavedProfiles.Items.Count > 0 Then
                    If cboSavedProfiles.SelectedIndex >= 0 Then
                        strProfileName = GetItemString(cboSavedProfiles, cboSavedProfiles.SelectedIndex)
                        ' The combo itself is passed to the dialog, along with a base path and the
                        ' error log file path built from the same helpers.
                        DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(cboSavedProfiles, strProfileName, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, strReportName, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                    End If
                End If
            Catch excp As Exception
                ' VB fills the Err object when the exception is caught, so its number and
                ' description are logged under this handler's tag.
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdNewProfile_Click")
            End Try

        End Sub
        ''' <summary>
        ''' Opens the same dialog in edit-existing mode. Besides needing a selection, this path also
        ''' needs the selected entry's item data to differ from -1.
        ''' </summary>
        Private Sub EditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
            Dim strProfileName As String = String.Empty
            Dim strReportName As String = String.Empty
            Try
                If cboSavedProfiles.Items.Count > 0 Then

                    If cboSavedProfiles.SelectedIndex >= 0 Then
                        ' Entries whose item data is -1 never reach the dialog, so they cannot be
                        ' edited.
                        If GetItemData(cboSavedProfiles, cboSavedProfiles.SelectedIndex) <> -1 Then
                            strProfileName = GetItemString(cboSavedProfiles, cboSavedProfiles.SelectedIndex)
                            DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(cboSavedProfiles, strProfileName, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, strReportName, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                        End If
                    End If
                End If


            Catch excp As Exception

                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdEditProfile_Click")
            End Try
        End Sub
        Private Sub ProfileListPaint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles fraServerSelForUserList.Paint

        End Sub
        ''' <summary>
        ''' Returns True when a real profile is selected and its computers have been read. A real
        ''' profile is one whose text is neither the placeholder nor empty. In the limited edition,
        ''' the profile's domain list must also pass IsValidScanProfileDomainList. The result is
        ''' still True when the profile yields no computers; in that case nothing is stored. If no
        ''' item is selected, ToString raises an exception, which the Catch logs, and the result
        ''' stays False.
        ''' </summary>
        Private Function ValidateProfileAndStoreServers(ByVal strReportName As String) As Boolean
            Dim blnRetValue As Boolean
            Dim lstServerNames As New List(Of String)
            blnRetValue = False
            Try
                ' The non-full-version branch adds only the domain check. The ElseIf branch
                ' repeats the same load and save steps without that check.
                If GB_FullVersion = False Then
                    ' VB's And evaluates both comparisons, so SelectedItem.ToString runs twice
                    ' here even when the first test already fails.
                    If cboSavedProfiles.SelectedItem.ToString() <> "--Select a Profile--" And cboSavedProfiles.SelectedItem.ToString() <> String.Empty Then
                        If IsValidScanProfileDomainList(cboSavedProfiles.SelectedItem.ToString()) = False Then
                            ShowAppEvalDomainRestrictionMessage()
                            blnRetValue = False
                            ' Exit Function skips the final Return, so the caller gets the
                            ' function's default Boolean value, False.
                            Exit Function
                        Else
                            GetComputerListView(cboSavedProfiles.SelectedItem.ToString(), lstServerNames)
                            If lstServerNames.Count > 0 Then
                                ' The object-type key written here is the same string
                                ' InitializeHostList assigns to GStr_Tab.
                                ' LoadSelectedProfileForObjectEnum needs this same key to find the
                                ' rows again.
                                Call SaveHostsForObjectEnum(strReportName, "Reports-Enumeration-UserGroups", lstServerNames, cboSavedProfiles.SelectedItem.ToString())
                            End If
                            blnRetValue = True
                        End If
                    End If
                ElseIf cboSavedProfiles.SelectedItem.ToString() <> "--Select a Profile--" And cboSavedProfiles.SelectedItem.ToString() <> String.Empty Then
                    GetComputerListView(cboSavedProfiles.SelectedItem.ToString(), lstServerNames)
                    If lstServerNames.Count > 0 Then
                        Call SaveHostsForObjectEnum(strReportName, "Reports-Enumeration-UserGroups", lstServerNames, cboSavedProfiles.SelectedItem.ToString())
                    End If
                    blnRetValue = True
                End If
            Catch excp As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "ValidateProfileAndStoreServers")
            End Try
            Return blnRetValue
        End Function
        ''' <summary>
        ''' Replaces the stored host list for one report and object type. It deletes the existing
        ''' rows, then inserts one row per host. If the backend matches neither option, or the
        ''' connection fails to open, nothing is written. The connection and recordset are
        ''' late-bound Objects, so each backend's helpers create and close them.
        ''' </summary>
        Private Sub SaveHostsForObjectEnum(ByVal u_ReportName As String, ByRef u_HostOption As String, ByRef u_ListOFHosts As List(Of String), ByVal strProfileName As String)
            Dim rsHosts As Object = Nothing
            Dim cnnHosts As Object = Nothing
            Dim blnSuccess As Boolean = False
            Dim blnRec As Boolean = False
            Dim strHostName As String
            Dim strDBName As String = String.Empty
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cnnHosts = CreateObject("ADODB.Connection")
                blnSuccess = OpenConnection(cnnHosts, GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                blnSuccess = OpenDBConnectionEx(cnnHosts, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                strDBName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            If blnSuccess Then
                strHostName = u_ReportName
                ' Deleting first keeps repeated saves for the same report and type from piling up
                ' duplicate rows. For MDB, strDBName is empty, so the table name has no prefix.
                cnnHosts.Execute("Delete from [" & strDBName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strHostName) & " and [Enum Object Type] = " & Quotes(u_HostOption), , adExecuteNoRecords)
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    rsHosts = CreateObject("ADODB.Recordset")
                    ' The always-false filter returns an empty recordset that still carries the
                    ' table's columns. AddNew can then be used without loading any existing rows.
                    blnRec = OpenRecordSet(rsHosts, "Select * from tblHostsListForObjectEnum where 1=2", cnnHosts, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    blnRec = mGlob.OpenRecordsetEx(cnnHosts, rsHosts, "Select * from [" & strDBName & "tblHostsListForObjectEnum] where 1=2")
                End If
                If blnRec Then
                    For Each strHost As String In u_ListOFHosts
                        Dim strScanLoc As String
                        Dim strServerName As String
                        strServerName = Nothing
                        strScanLoc = strHost
                        strServerName = Mid(strScanLoc, InStr(strScanLoc, "\") + 1)
                        rsHosts.AddNew()
                        ' The host entry is stored exactly as given, including any text before a
                        ' backslash.
                        rsHosts("Host Name") = strScanLoc
                        rsHosts("Report Name") = strHostName
                        rsHosts("Enum Object Type") = u_HostOption
                        ' HostOption is always written as 2. LoadSelectedProfileForObjectEnum
                        ' reads this value back into its FileAttributes argument.
                        rsHosts("HostOption") = 2
                        rsHosts("ProfileName") = strProfileName
                        rsHosts.Update()
                    Next
                    ' The recordset is closed before the connection, each with the helper that
                    ' matches the backend that opened it.
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rsHosts, True)
                    Else
                        CloseRecordsetEx(rsHosts)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(cnnHosts)
                Else
                    CloseDBConnectionEx(cnnHosts)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Adds each non-empty source in strValueSelected to arrServerList, unless tblStatus
        ''' already has a row for that source under this report. Sources already in the list are not
        ''' added again. The report key is the text after the first hyphen. For example,
        ''' "Sched-Weekly" becomes "Weekly". A name with no hyphen is used whole, because InStr
        ''' returns 0 and Mid then starts at position 1.
        ''' </summary>
        Private Sub HostSelectionChangedForObjectEnum(ByVal strValueSelected As List(Of String), ByRef strReportName As String, ByRef strServerName As String, ByRef arrServerList As List(Of String), ByVal strDBName As String)
            Dim blnSuccess As Boolean
            Dim l_strReportName As String
            Try
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' In the MDB branch the table name needs no prefix, so any caller-supplied
                    ' prefix is dropped.
                    strDBName = String.Empty
                End If
                blnSuccess = False
                l_strReportName = Mid(strReportName, InStr(strReportName, "-") + 1)
                'To skip servers which have Permission/Access Denied issue while generating UserGroup enumeration
                If strValueSelected.Count > 0 Then
                    For Each strSrc As String In strValueSelected
                        If String.IsNullOrEmpty(strSrc) = False Then
                            ' tblStatus stores sources with a leading double backslash, so the
                            ' lookup adds it before comparing.
                            Dim strExistsSQL As String = "Select * from [" & strDBName & "tblStatus] where [Src] = " & Quotes("\\" & strSrc) & "  And [ReportName] = " & Quotes(l_strReportName)
                            If Not HasData(strExistsSQL, strServerName) Then
                                If String.IsNullOrEmpty(strSrc) = False Then
                                    If Not arrServerList.Contains(strSrc) Then
                                        arrServerList.Add(strSrc)
                                    End If
                                End If

                            End If
                        End If
                    Next
                End If


            Catch excp As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "HostSelChangedForObjectEnumeration_Profile")
            End Try
        End Sub
        Private Sub UpdateNextButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboSavedProfiles.SelectedIndexChanged
            ' This only runs while optSelectScanProfile is checked; otherwise cmdNext keeps its current
            ' state.
            If optSelectScanProfile.Checked = True Then
                ' Only the placeholder text disables Next; any other selected entry enables it. An
                ' empty combo leaves the button as it was.
                If cboSavedProfiles.Items.Count > 0 Then
                    If cboSavedProfiles.SelectedItem.ToString() <> "--Select a Profile--" Then
                        cmdNext.Enabled = True
                    Else
                        cmdNext.Enabled = False
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Points the shared data handler at the Reports resource and the user-group enumeration
        ''' tab. It then strips each server entry down to the text after its first backslash; for
        ''' example, "CORP\srv01" becomes "srv01". When the list is non-empty, it asks the handler
        ''' to check the enumerator tables for the active backend. With an empty list, only the
        ''' handler settings change.
        ''' </summary>
        Private Sub InitializeHostList(ByVal lstServers As List(Of String))
            Dim enumerator As NTFSAuditorManager.Enumerator
            Dim strServerName() As String = Nothing
            Dim strServerList As String = String.Empty
            Dim x As String
            GObj_DataHandler.GStr_Resource = "Reports"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            enumerator = New NTFSAuditorManager.Enumerator
            enumerator.GObj_DataHandler = GObj_DataHandler
            Dim i As Int16 = 0
            If lstServers.Count > 0 Then
                ReDim strServerName(lstServers.Count - 1)
            End If
            If lstServers.Count > 0 Then
                For Each strServer As String In lstServers
                    strServerList = strServer
                    x = strServerList

                    ' InStr returns 0 when there is no backslash, and the entry is then kept as it
                    ' is.
                    If InStr(x, "\") <> 0 Then
                        x = Mid(x, InStr(x, "\") + 1)
                    End If
                    strServerName(i) = x
                    i = i + 1

                Next

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' The MDB backend checks the enumerator database file, while the SQL backend
                    ' checks its tables.
                    GObj_DataHandler.CheckDb("Enumerator")
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    GObj_DataHandler.CheckSQLDBTables("Enumerator")
                End If
            End If
            enumerator = Nothing
            strServerName = Nothing
        End Sub
        ''' <summary>
        ''' Builds the account-type part of an SQL IN clause from the three check boxes. Each
        ''' checked type is quoted and comma-separated. For example, with User and the local-group
        ''' box checked, the result is "'User','&lt;local group box text&gt;'". With nothing
        ''' checked, strFilter is empty, and LoadAllAccountsListToListView_Profile then applies no
        ''' type filter.
        ''' </summary>
        Private Sub BuildAccountTypeFilter(ByRef objListView As ListView, ByRef arrList As List(Of String), ByRef strFilter As String)
            On Error Resume Next
            Dim strGroupName As String = ""
            If chkUser.CheckState = CheckState.Checked Then
                strGroupName = strGroupName & "'User',"
            End If
            If chkGlobalGroup.CheckState = CheckState.Checked Then
                strGroupName = strGroupName & "'" & chkGlobalGroup.Text & "',"
            End If
            If chkLocalGroup.CheckState = CheckState.Checked Then
                strGroupName = strGroupName & "'" & chkLocalGroup.Text & "',"
            End If

            If ISEmpty(strGroupName) = False Then
                ' Drops the trailing comma left by the last appended type.
                strGroupName = Strings.Left(strGroupName, Len(strGroupName) - 1)
            End If
            strFilter = strGroupName

            ' Refreshes the remove button's state after the filter is rebuilt.
            UpdateRemoveButtonState()
        End Sub
        ''' <summary>
        ''' Fills the grid with the distinct accounts found on the given servers, optionally limited
        ''' by the type filter from BuildAccountTypeFilter. Server names are prefixed with "\\", and
        ''' embedded single quotes are doubled before they go into the IN list. For example, the
        ''' servers srv01 and o'b give "'\\srv01','\\o''b'". Results are sorted by account name only
        ''' when a type filter is applied.
        ''' </summary>
        Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
            ' With On Error Resume Next, a failing statement is skipped and the statements after
            ' it still run.
            On Error Resume Next
            Dim strSQL As String
            Dim strServer As String
            Dim strTempSrvNames As String = String.Empty
            Dim objDataAdapter As OleDbDataAdapter
            Dim objConnection As OleDbConnection
            Dim objDataSet As DataSet
            Dim objDataAdapterSQLServer As SqlDataAdapter
            Dim objConnectionSQLServer As SqlConnection
            Dim objDataSetSQLServer As DataSet
            For Each strServer In Servernames
                strTempSrvNames = strTempSrvNames & "'\\" & Replace(strServer, "'", "''") & "',"
            Next
            If ISEmpty(strTempSrvNames) = False Then
                strTempSrvNames = Strings.Left(strTempSrvNames, Len(strTempSrvNames) - 1)
            End If

            ' In the MDB path, strDBName names the database file to open. In the SQL path, it
            ' names the database that qualifies the Enumeration-prefixed table.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                If ISEmpty(strFilter) Then
                    strSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strTempSrvNames & ")"
                Else
                    strSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strTempSrvNames & ")" & _
                             "  And [Account Type] in (" & strFilter & ") order by [Account Name]"
                End If
            Else
                If ISEmpty(strFilter) Then
                    strSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & strTempSrvNames & ")"
                Else
                    strSQL = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & strTempSrvNames & ")" & _
                             "  And [Account Type] in (" & strFilter & ") order by [Account Name]"
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                objConnection = Nothing
                objDataAdapter = Nothing
                ' The grid is unbound before the query, so it stays empty if the connection cannot
                ' be opened.
                objgrdview.DataSource = Nothing

                If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(objConnection, strDBName) Then
                    objDataAdapter = New OleDbDataAdapter(strSQL, objConnection)
                    objDataSet = New DataSet
                    objDataAdapter.Fill(objDataSet, "ResultTable")
                    objgrdview.DataSource = objDataSet.Tables("ResultTable")
                End If
                ' The close helper is called whether or not the open succeeded.
                DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(objConnection)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                objConnectionSQLServer = New SqlConnection
                objDataAdapterSQLServer = Nothing
                objgrdview.DataSource = Nothing

                If OpenSQLConnection(objConnectionSQLServer, strDBName) Then
                    objDataAdapterSQLServer = New SqlDataAdapter(strSQL, objConnectionSQLServer)
                    objDataSetSQLServer = New DataSet
                    objDataAdapterSQLServer.Fill(objDataSetSQLServer, "ResultTable")
                    objgrdview.DataSource = objDataSetSQLServer.Tables("ResultTable")
                End If
                CloseSQLConnection(objConnectionSQLServer, False)
            End If
        End Sub

        ''' <summary>
        ''' Reads the stored host rows for one report and object type, and returns the profile name
        ''' and host option through its ByRef arguments. Every row overwrites both values, so the
        ''' last row read wins. DBNull becomes "" for the profile name and 0 for the host option. If
        ''' there are no rows, or the connection fails, the caller's values are left unchanged.
        ''' </summary>
        Private Sub LoadSelectedProfileForObjectEnum(ByRef FileAttributes As Integer, ByVal strHostName As String, ByVal strHostOption As String, ByRef strProfileName As String)
            Dim rTempConfig As Object = Nothing
            Dim cTempConfig As Object = Nothing
            Dim blnSuccess As Boolean = False
            Dim blnRec As Boolean = False
            Dim strSQL As String = Nothing
            Dim blnEOF As Boolean = False
            Dim strDBName As String = String.Empty
            Try
                ' The wait cursor is shown only while the lookup runs.
                Windows.Forms.Cursor.Current = Cursors.WaitCursor

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    cTempConfig = CreateObject("ADODB.Connection")
                    blnSuccess = OpenConnection(cTempConfig, GObj_DataHandler.DbName("TempScheduleInfo"))
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    blnSuccess = OpenDBConnectionEx(cTempConfig, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                    strDBName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                End If

                ' The query uses the same report-name and object-type keys that
                ' SaveHostsForObjectEnum writes.
                strSQL = "Select distinct * from [" & strDBName & "tblHostsListForObjectEnum] where [Report Name] = " & _
                       Quotes(strHostName) & " And [Enum Object Type] = " & Quotes(strHostOption)

                If blnSuccess = True Then

                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        rTempConfig = CreateObject("ADODB.Recordset")
                        blnRec = OpenRecordSet(rTempConfig, strSQL, cTempConfig, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                    ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        blnRec = mGlob.OpenRecordsetEx(cTempConfig, rTempConfig, strSQL)
                    End If

                    If blnRec = True Then
                        blnEOF = rTempConfig.EOF
                        ' Each pass overwrites the output arguments, so after the loop they hold
                        ' the values from the last row.
                        Do While (Not rTempConfig.EOF)
                            If Not IsDBNull(rTempConfig("ProfileName").Value) Then
                                strProfileName = rTempConfig("ProfileName").Value
                            Else
                                strProfileName = ""
                            End If
                            If Not IsDBNull(rTempConfig("HostOption").Value) Then
                                FileAttributes = rTempConfig("HostOption").Value
                            Else
                                FileAttributes = 0
                            End If
                            rTempConfig.MoveNext()
                        Loop

                        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                            CloseRecordset(rTempConfig, True)
                        Else
                            CloseRecordsetEx(rTempConfig)
                        End If
                    End If

                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        CloseConnection(cTempConfig)
                    Else
                        CloseDBConnectionEx(cTempConfig)
                    End If

                End If
                ' Passing 0 to the Win32 LockWindowUpdate releases any window-drawing lock. The
                ' default cursor is then restored after the lookup.
                LockWindowUpdate(0)
                Windows.Forms.Cursor.Current = Cursors.Default
            Catch excp As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "LoadSelectedProfileForObjectEnum")
            End Try
        End Sub

        Private Sub ReuseEnumerationChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            If optSelectServer.Checked Then
            End If
        End Sub
        ''' <summary>
        ''' Adds the account typed in txtSpecifyAccountName to the selected list. An empty entry, or one
        ''' IsValidAccountName rejects, shows the Domain\Account message.
        ''' </summary>
        Private Sub AddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecifyAccountName.Click
            ' blnRetValue starts as False, so empty or blank input goes straight to the format
            ' message without calling the validator.
            Dim blnRetValue As Boolean
            Dim strAccntName As String = String.Empty
            Dim strAccount As String = String.Empty
            strAccntName = Trim(txtSpecifyAccountName.Text)
            If String.IsNullOrEmpty(strAccntName) = False Then
                blnRetValue = IsValidAccountName(strAccntName)
            End If
            If blnRetValue = True Then
                If ListItemPresent(lvwSelectedAccounts, strAccntName) = False Then
                    ' The item key is the lowercased name and the text is the name as typed. The
                    ' typed name is only cleared after a successful add.
                    lvwSelectedAccounts.Items.Add(LCase(strAccntName), strAccntName, "")
                    txtSpecifyAccountName.Text = String.Empty
                Else
                    MessageBox.Show(Quotes(strAccntName) & " already exists in the list.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show("Specify a valid account name in Domain\Account format.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Whatever the outcome, the first item is selected and the remove button follows
            ' whether the list has entries.
            If lvwSelectedAccounts.Items.Count > 0 Then
                cmdRemoveAccntFromList.Enabled = True
                lvwSelectedAccounts.Items(0).Selected = True
            Else
                cmdRemoveAccntFromList.Enabled = False
            End If
            If txtSpecifyAccountName.Enabled Then
                txtSpecifyAccountName.Focus()
            End If
            UpdateRemoveButtonState()
            ' Next is available only while at least one account is in the selected list.
            cmdNext.Enabled = lvwSelectedAccounts.Items.Count > 0
        End Sub
        ''' <summary>
        ''' Builds the multi-line help text that explains the three account-name forms and shows it
        ''' as a balloon over the account text box.
        ''' </summary>
        Private Sub ShowAccountTooltip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdInfotip.Click
            Dim ToolString As String
            ToolString = "Enter user or group account names for which you" & vbCrLf & _
                         "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & _
                         "Example. " & vbCrLf & _
                         "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                         "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                         "For Local account, <Server Name>\<Account name>"
            ShowTooltip(ToolString, txtSpecifyAccountName, "Specify User/Group Accounts", ToolTipIcon.Info)
            ShowTooltip(ToolString, txtSpecifyAccountName, "Specify User/Group Accounts", ToolTipIcon.Info)
        End Sub
        ''' <summary>
        ''' Reconfigures the form's single ToolTip1 on each call, so the title, icon and balloon
        ''' style come from the latest caller. The tip is shown for 10000 ms, which is ten seconds.
        ''' </summary>
        Private Sub ShowTooltip(ByVal ToolString As String, ByRef CurrentControl As System.Windows.Forms.IWin32Window, _
                             Optional ByVal ToolTipTitleString As String = "", _
                             Optional ByRef enmIcon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.None)
            With ToolTip1
                .ToolTipTitle = ToolTipTitleString
                .ToolTipIcon = enmIcon
                .ShowAlways = False
                .IsBalloon = True
                .BackColor = System.Drawing.Color.AliceBlue
                .Show(ToolString, CurrentControl, 10000)
            End With
        End Sub
        ''' <summary>
        ''' Any mouse press on the form surface clears open tooltips after the base handling runs.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            ToolTip1.RemoveAll()
        End Sub
        Private Sub AccountNameKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtSpecifyAccountName.KeyDown
            If eventArgs.KeyValue = System.Windows.Forms.Keys.Enter Then
                ' Pressing Enter runs the same add path as the button, with cmdSpecifyAccountName passed as
                ' the sender.
                Call AddAccountClick(cmdSpecifyAccountName, New System.EventArgs())
            End If
        End Sub
        ''' <summary>
        ''' Clicking into the account text box also dismisses the balloon shown by the info button.
        ''' </summary>
        Private Sub TooltipMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtSpecifyAccountName.MouseDown
            ToolTip1.RemoveAll()
        End Sub
        ''' <summary>
        ''' Stores the selected account list under the given profile, report, creation date and
        ''' admin name. It then persists the reuse-enumeration check box as a user setting.
        ''' </summary>
        Private Sub SaveAccountsAndSettings(ByVal strProfileName As String, ByVal strReportName As String, ByVal strCreatedDate As String, ByVal strAdminName As String)
            SaveAccountsListForScanProfilePowerExport(lvwSelectedAccounts, strProfileName, strReportName, strCreatedDate, strAdminName)
            ' chkUsethisEnum's state is stored as the ReuseEnumeration user setting. Save writes
            ' it out so it is kept for the next session.
            My.Settings.ReuseEnumeration = Me.chkUsethisEnum.Checked
            My.Settings.Save()
        End Sub
        ''' <summary>
        ''' Follows the same guards as the scan-profile edit. A selected entry whose item data is
        ''' not -1 is passed by name to EditAccountProfile.
        ''' </summary>
        Private Sub EditAccountProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditAccountProf.Click
            Dim strProfileName As String = String.Empty
            Dim strReportName As String = String.Empty
            Try
                If cboSavedAccProfile.Items.Count > 0 Then

                    If cboSavedAccProfile.SelectedIndex >= 0 Then
                        If GetItemData(cboSavedAccProfile, cboSavedAccProfile.SelectedIndex) <> -1 Then
                            strProfileName = GetItemString(cboSavedAccProfile, cboSavedAccProfile.SelectedIndex)
                            EditAccountProfile(strProfileName)
                        End If
                    End If
                End If


            Catch excp As Exception

                WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdEditAccountProf_Click")
            End Try
        End Sub

        ''' <summary>
        ''' The account-profile combo is handed to CreateAccountProfile.
        ''' </summary>
        Private Sub CreateAccountProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewAccountProf.Click
            CreateAccountProfile(cboSavedAccProfile)
        End Sub

        Private Sub UpdateAccountNextButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboSavedAccProfile.SelectedIndexChanged
            ' This mirrors the scan-profile handler but depends on optProfUserGroup and
            ' cboSavedAccProfile.
            If optProfUserGroup.Checked = True Then
                ' As in the scan-profile handler, an empty combo leaves Next unchanged, and only
                ' the placeholder text disables it.
                If cboSavedAccProfile.Items.Count > 0 Then
                    If cboSavedAccProfile.SelectedItem.ToString() <> "--Select a Profile--" Then
                        cmdNext.Enabled = True
                    Else
                        cmdNext.Enabled = False
                    End If
                End If
            End If
        End Sub


    End Class
End Namespace
