' Runs the profile and server choices on the archive export form, keeping the Next button and the
' profile controls in step with the option buttons, the profile combo and the server text box. For
' a chosen scan profile, ValidateProfileAndStoreServers resolves its computers and SaveHostList
' writes them to tblHostsListForObjectEnum under the report name, which LoadProfileSettings later
' reads back. FilterNewHosts keeps only hosts with no status row for the report,
' CollectEnumerationHosts enumerates servers into the Enumerator database, and RefreshAccountList
' then shows the matching accounts in dgAccountList. The text "--Select a Profile--" marks the
' combo entry that is never treated as a real profile.
Imports Microsoft.VisualBasic.ControlChars
Imports NTFSAuditorCommon
Imports System.Data.OleDb
Imports NTFSAuditorManager
Imports Microsoft.Win32

Namespace ReportScheduling
Partial Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Unknown is 0, so a variable of this type that is never assigned holds Unknown.
    ''' </summary>
    Enum ReportCategory
        BuiltinReportCategory_Unknown = 0
        BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
        BuiltinReportCategory_PERMISSIONS_REPORTS = 2
    End Enum
    ''' <summary>
    ''' Matches the name exactly against eight fixed root labels, so a differently worded label
    ''' gives False. If the Catch block runs, the function ends without a Return and gives False.
    ''' </summary>
    Public Function IsRootNode(ByVal name As String) As Boolean
        Try
            Select Case name
                Case "Domain Reports", "Domains", "Server Reports", "Users and Groups", "Policies", "Events", "Services", "Shares and Resources"
                    Return True
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "IsRootNode")
        End Try
    End Function
    ''' <summary>
    ''' Covers only three of the eight labels that IsRootNode accepts, so a name can be a root for
    ''' IsRootNode and not for this function.
    ''' </summary>
    Public Function IsRootNode_Builtin(ByVal name As String) As Boolean
        Try
            Select Case name
                Case "Domains", "Users and Groups", "Shares and Resources"
                    Return True
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "IsRootNode_Builtin")
        End Try
    End Function
    ''' <summary>
    ''' Both option buttons share this handler, so it runs for the button being cleared as well as
    ''' the one being set. If neither button is checked, cmdNext keeps its previous state.
    ''' </summary>
    Private Sub UpdateControlStates(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSelectScanProfile.CheckedChanged, optSelectServer.CheckedChanged
        Try
            cboSavedProfiles.Enabled = optSelectScanProfile.Checked
            cmdNewProfile.Enabled = optSelectScanProfile.Checked
            cmdEditProfile.Enabled = optSelectScanProfile.Checked

            ' IIf returns an Object that is converted back to Boolean, so the result equals
            ' optSelectServer.Checked.
            txtUsersListServerName.Enabled = IIf(optSelectServer.Checked, True, False)
            cmdDomainList2.Enabled = IIf(optSelectServer.Checked, True, False)


            If optSelectServer.Checked Then
                If Not String.IsNullOrEmpty(txtUsersListServerName.Text.Trim) Then cmdNext.Enabled = True Else cmdNext.Enabled = False
            ElseIf optSelectScanProfile.Checked Then
                ' If nothing is selected, SelectedItem is Nothing and cmdNext is disabled.
                If cboSavedProfiles.SelectedItem IsNot Nothing AndAlso cboSavedProfiles.SelectedItem.ToString <> "--Select a Profile--" Then cmdNext.Enabled = True Else cmdNext.Enabled = False
            End If

        Catch ex As Exception
            ' The log entry uses the older handler name, so searches of the log must use that
            ' name.
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "optSelectServer_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing when the combo is empty or has no selection. The selected entry is passed as
    ''' the starting profile with the create-new disposition, along with the data folder and the
    ''' error log path.
    ''' </summary>
    Private Sub NewProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
        Dim ProfileName As String = String.Empty
        Dim OutputProfileName As String = String.Empty
        Try

            If cboSavedProfiles.Items.Count > 0 Then
                If cboSavedProfiles.SelectedIndex >= 0 Then
                    ProfileName = Compatibility.VB6.Support.GetItemString(cboSavedProfiles, cboSavedProfiles.SelectedIndex)
                    ' Unlike EditProfileClick, this does not check ItemData, so any selected entry
                    ' can be passed in.
                    DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(cboSavedProfiles, ProfileName, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, OutputProfileName, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "cmdNewProfile_Click")
        End Try
    End Sub
    Private Sub EditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
        Dim ProfileName As String = String.Empty
        Dim OutputProfileName As String = String.Empty
        Try

            If cboSavedProfiles.Items.Count > 0 Then
                If cboSavedProfiles.SelectedIndex >= 0 Then
                    ' Entries whose item data is -1 are never opened for editing, so the button
                    ' silently does nothing for them.
                    If Compatibility.VB6.Support.GetItemData(cboSavedProfiles, cboSavedProfiles.SelectedIndex) <> -1 Then
                        ProfileName = Compatibility.VB6.Support.GetItemString(cboSavedProfiles, cboSavedProfiles.SelectedIndex)
                        DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(cboSavedProfiles, ProfileName, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, OutputProfileName, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "cmdEditProfile_Click")
        End Try
    End Sub
    Private Sub HandlePaint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles fraServerSelForUserList.Paint

    End Sub
    ''' <summary>
    ''' Returns True only when a real profile is selected, and in the evaluation build only if its
    ''' domain list also passes the check. If no item is selected, SelectedItem.ToString throws, the
    ''' error is logged and False is returned.
    ''' </summary>
    Private Function ValidateProfileAndStoreServers(ByVal strReportName As String) As Boolean

        Dim ServerList As List(Of String) = New List(Of String)
        Dim blnResult As Boolean = False

        Try

            ' In the evaluation build, the profile's domains are checked, and the placeholder or
            ' an empty name saves nothing and returns False. The full build skips the domain check.
            If GB_FullVersion = False Then
                ' And, not AndAlso, evaluates both comparisons, and each one calls ToString on the
                ' selection.
                If cboSavedProfiles.SelectedItem.ToString <> "--Select a Profile--" And cboSavedProfiles.SelectedItem.ToString <> String.Empty Then
                    If IsValidScanProfileDomainList(cboSavedProfiles.SelectedItem.ToString) = False Then
                        ShowAppEvalDomainRestrictionMessage()
                        blnResult = False
                        Return False
                    End If
                    ' The host list is saved only when the profile resolves to at least one
                    ' computer, but True is still returned when it resolves to none.
                    GetComputerListView(cboSavedProfiles.SelectedItem.ToString, ServerList)
                    If ServerList.Count > 0 Then
                        SaveHostList(strReportName, "Reports-Enumeration-UserGroups", ServerList, cboSavedProfiles.SelectedItem.ToString)
                    End If
                    blnResult = True
                End If
            ElseIf cboSavedProfiles.SelectedItem.ToString <> "--Select a Profile--" And cboSavedProfiles.SelectedItem.ToString <> String.Empty Then
                GetComputerListView(cboSavedProfiles.SelectedItem.ToString, ServerList)
                If ServerList.Count > 0 Then
                    SaveHostList(strReportName, "Reports-Enumeration-UserGroups", ServerList, cboSavedProfiles.SelectedItem.ToString)
                End If
                blnResult = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "ValidateProfileAndStoreServers")
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' The delete, the inserts and the closes have no error handler, so any failure goes up to the
    ''' caller. ValidateProfileAndStoreServers catches and logs it. If OpenBackEndStore fails,
    ''' nothing is written and no error is raised.
    ''' </summary>
    Private Sub SaveHostList(ByVal strReportName As String, ByRef strTabName As String, ByRef arrSelectedServers As List(Of String), ByVal strProfileName As String)
        Dim objDB As Object = Nothing
        Dim objRS As Object = Nothing
        Dim strServerName As String

        objDB = CreateObject("ADODB.Connection")
        ' The prefix from BackEndTablePrefix goes in front of the table name inside the brackets,
        ' so the same SQL serves whichever back end is configured.
        Dim strTable As String = BackEndTablePrefix("TempScheduleInfo")
        If OpenBackEndStore(objDB, "TempScheduleInfo") Then
            ' Earlier rows for this report and tab are deleted first, so saving again replaces the
            ' host list instead of adding duplicates.
            objDB.Execute("Delete from [" & strTable & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " and [Enum Object Type] = " & Quotes(strTabName), , adExecuteNoRecords)
            objRS = CreateObject("ADODB.Recordset")
            ' The condition 1=2 returns no rows, so the recordset only supplies the table's
            ' columns for AddNew.
            If OpenRecordSet(objRS, "Select * from [" & strTable & "tblHostsListForObjectEnum] where 1=2", objDB, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) = True Then
                For Each strServer As String In arrSelectedServers
                    strServerName = Nothing
                    strServerName = Mid(strServer, InStr(strServer, "\") + 1)

                    objRS.AddNew()
                    ' The full entry is stored as given, including any prefix before a backslash.
                    ' HostOption 2 and the profile name are recorded with each host so
                    ' LoadProfileSettings can read them back.
                    objRS("Host Name") = strServer
                    objRS("Report Name") = strReportName
                    objRS("Enum Object Type") = strTabName
                    objRS("HostOption") = 2
                    objRS("ProfileName") = strProfileName
                    objRS.Update()
                Next
                Call CloseRecordset(objRS, True)
            End If
            Call CloseConnection(objDB)
        End If
    End Sub
    ''' <summary>
    ''' Appends to NewServerList without clearing it, so a caller can collect hosts over several
    ''' calls. Duplicates and empty names are skipped.
    ''' </summary>
    Private Sub FilterNewHosts(ByVal ServerList As List(Of String), ByRef strTabName As String, ByRef strDBName As String, ByRef NewServerList As List(Of String))
        Dim blnFound As Boolean
        Dim strReportName As String
        Try
            blnFound = False
            ' The status report name is the text after the first hyphen. For
            ' "Reports-Enumeration-UserGroups" the hyphen is at position 8, so the name is
            ' "Enumeration-UserGroups". With no hyphen, InStr gives 0 and the whole tab name is
            ' used.
            strReportName = Mid(strTabName, InStr(strTabName, "-") + 1)
            If ServerList.Count > 0 Then
                For Each item As String In ServerList
                    If Not String.IsNullOrEmpty(item) Then
                        ' A host is kept only when HasData gives False for a status row whose Src
                        ' is "\\" plus the host name.
                        If Not HasData("Select * from [" & BackEndTablePrefix("Enumerator") & "tblStatus] where [Src] = " & Quotes("\\" & item) & "  And [ReportName] = " & Quotes(strReportName), strDBName) Then
                            If Not String.IsNullOrEmpty(item) Then
                                If NewServerList.Contains(item) Then

                                Else
                                    NewServerList.Add(item)
                                End If
                            End If
                        End If
                    End If
                Next item
            End If


        Catch ex As Exception
            ' The log entry carries another procedure name, so searches of the log must use that
            ' name.
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Sub
    Private Sub UpdateNextEnabled(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboSavedProfiles.SelectedIndexChanged
        ' This checks for Nothing first, like the check in UpdateControlStates.
        If cboSavedProfiles.SelectedItem IsNot Nothing AndAlso cboSavedProfiles.SelectedItem.ToString <> "--Select a Profile--" Then cmdNext.Enabled = True Else cmdNext.Enabled = False
    End Sub

    ''' <summary>
    ''' Sets the shared data handler's resource and tab before the enumerator is created and given
    ''' that handler. Nothing is enumerated when ServerList is empty.
    ''' </summary>
    Private Sub CollectEnumerationHosts(ByVal ServerList As List(Of String))
        ' The counter is a Short, so it can index at most 32767 servers.
        Dim lCount As Short
        Dim enumerator As Object
        Dim lpPath As String
        Dim strSourceFolder As String = String.Empty
        Dim arr3() As String = Nothing

        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"


        enumerator = New Enumerator
        enumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        lCount = 0
        If ServerList.Count > 0 Then ReDim arr3(ServerList.Count - 1)
        If ServerList.Count > 0 Then
            For Each strServerName As String In ServerList
                strSourceFolder = strServerName
                lpPath = strSourceFolder
                ' Only the text after the first backslash is kept, so "CORP\FS01" becomes "FS01",
                ' while "\\FS01" becomes "\FS01".
                If InStr(lpPath, "\") Then
                    lpPath = Mid(lpPath, InStr(lpPath, "\") + 1)
                End If
                arr3(lCount) = lpPath
                lCount = lCount + 1
            Next
            ' The Enumerator database is checked first, before Collect writes to it.
            Call StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ' No user names or passwords: the servers are enumerated with the current credentials.
            enumerator.Collect(arr3, New String(UBound(arr3)) {}, New String(UBound(arr3)) {}, False)
        End If
        enumerator = Nothing

        arr3 = Nothing
    End Sub

    ''' <summary>
    ''' On Error Resume Next skips any failing step, so the grid may stay empty. The result is
    ''' always loaded into dgAccountList, and UpdateButtonStates runs after the load.
    ''' </summary>
    Private Sub RefreshAccountList(ByRef objectList As ListView, ByRef arrSelectedServers As List(Of String), ByRef strDBName As String)
        On Error Resume Next
        Dim strFilter As String = ""
        ' Builds a quoted, comma-separated list of account types. For example, with User and the
        ' local group checked it becomes "'User','<local group text>'" after the trailing comma is
        ' removed.
        If chkUser.CheckState = CheckState.Checked Then
            strFilter &= "'User',"
        End If
        If chkGlobalGroup.CheckState = CheckState.Checked Then
            strFilter = strFilter & "'" & chkGlobalGroup.Text & "',"
        End If
        If chkLocalGroup.CheckState = CheckState.Checked Then
            strFilter = strFilter & "'" & chkLocalGroup.Text & "',"
        End If
        If Not ISEmpty(strFilter) Then
            strFilter = Strings.Left(strFilter, Len(strFilter) - 1)
        End If
        LoadAllAccountsListToListView_Profile(dgAccountList, arrSelectedServers, strFilter, strDBName)
        UpdateButtonStates()
        ' The first row is selected so that a current account exists after each refresh.
        If dgAccountList.Rows.Count > 0 Then
            dgAccountList.Rows(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Without a type filter the query has no ORDER BY, so row order is not fixed. The DataSource
    ''' is cleared first, so a failed query leaves the grid empty rather than showing old rows.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strServer As String = String.Empty
        Dim SqlStmnt As String = String.Empty
        Dim strList As String = String.Empty
        Dim serverParams As List(Of String) = New List(Of String)
        ' Each server adds one "?" placeholder (on SQL Server a named "@p<n>"). OLE DB parameters are
        ' positional, so serverParams must be added in this same order.
        For Each strServer In Servernames
            ' For two servers this gives "?,?" on MDB, or "@p0,@p1" on SQL Server, with the values
            ' "\\A" and "\\B".
            strList = strList + If(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, "?", "@p" & serverParams.Count) + ","
            serverParams.Add("\\" + strServer)
        Next
        If ISEmpty(strList) = False Then
            strList = Strings.Left(strList, Len(strList) - 1)
        End If
        If ISEmpty(strFilter) Then
            SqlStmnt = "Select distinct [Account Name],[Account Type] from [" & BackEndTablePrefix("Enumerator") & "tblAllAccounts] where [ServerName] in ( " + strList + ")"
        Else
            SqlStmnt = "Select distinct [Account Name],[Account Type] from [" & BackEndTablePrefix("Enumerator") & "tblAllAccounts] where [ServerName] in (" & strList & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
        End If
        Dim objConn As OleDbConnection = Nothing
        Dim da As OleDbDataAdapter = Nothing
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' On SQL Server the Enumerator database is read through SqlClient, as Power Export does.
            Dim sqlConn As SqlClient.SqlConnection = Nothing
            If DatabaseHelper.OpenSQLConnection(sqlConn, strDBName) Then
                Dim sqlDa As New SqlClient.SqlDataAdapter(SqlStmnt, sqlConn)
                ' The names are bound in the same order as the "@p<n>" placeholders were numbered
                ' in the SQL.
                For i As Integer = 0 To serverParams.Count - 1
                    sqlDa.SelectCommand.Parameters.AddWithValue("@p" & i, serverParams(i))
                Next
                Dim dsSql As DataSet = New DataSet
                sqlDa.Fill(dsSql, "ResultTable")
                objgrdview.DataSource = dsSql.Tables("ResultTable")
            End If
            ' The SQL connection is closed whether or not it opened.
            DatabaseHelper.CloseSQLConnection(sqlConn, False)
        ElseIf DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(objConn, strDBName) Then
            da = New OleDbDataAdapter(SqlStmnt, objConn)
            For Each serverParam As String In serverParams
                da.SelectCommand.Parameters.AddWithValue("?", serverParam)
            Next
            Dim ds2 As DataSet = New DataSet
            da.Fill(ds2, "ResultTable")
            objgrdview.DataSource = ds2.Tables("ResultTable")
        End If
        DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(objConn)
    End Sub
    ''' <summary>
    ''' Each row overwrites both ByRef results, so when several rows match, the last row read wins.
    ''' When no row matches, both keep the values the caller passed in. Null columns become "" and
    ''' 0.
    ''' </summary>
    Private Sub LoadProfileSettings(ByRef HostOptionctr As Integer, ByVal reportname As String, ByVal strTabName As String, ByRef strProfileName As String)
        Dim blnIsEOF As Boolean
        Dim objDB As Object = Nothing
        Dim objRS As Object = Nothing

        ' The wait cursor is shown during the read and set back to Default at the end, but only if
        ' no error occurs before then.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        objDB = CreateObject("ADODB.Connection")
        Dim Sql As String = "Select distinct * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(reportname) & " And [Enum Object Type] = " & Quotes(strTabName)
        If OpenBackEndStore(objDB, "TempScheduleInfo") Then
            objRS = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objRS, Sql, objDB, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                blnIsEOF = objRS.EOF
                While Not objRS.EOF
                    If IsDBNull(objRS("ProfileName").Value) = False Then
                        strProfileName = objRS("ProfileName").Value
                    Else
                        strProfileName = ""
                    End If

                    If IsDBNull(objRS("HostOption").Value) = False Then
                        HostOptionctr = CInt(objRS("HostOption").Value)
                    Else
                        HostOptionctr = 0
                    End If
                    Call objRS.MoveNext()
                End While
                Call CloseRecordset(objRS, True)
            End If
            Call CloseConnection(objDB)
        End If
        ' Passing 0 to LockWindowUpdate releases any window update lock that is in place.
        LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' This fires even when the server option is not selected. UpdateControlStates then sets
    ''' cmdNext again whenever an option button changes.
    ''' </summary>
    Private Sub OnDomainTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUsersListServerName.TextChanged
        If Not String.IsNullOrEmpty(txtUsersListServerName.Text.Trim) Then cmdNext.Enabled = True Else cmdNext.Enabled = False
    End Sub

End Class
End Namespace
