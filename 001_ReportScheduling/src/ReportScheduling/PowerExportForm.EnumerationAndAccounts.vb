' Reads and writes the per-report host and account lists kept in the TempScheduleInfo store for
' the power export form. Each routine follows the same sequence: it opens a connection suited to
' the active backend (an MDB file through ADODB, or SQL Server with a table-name prefix), queries
' tblHostsListForObjectEnum or tblAccountsList, walks the rows, and closes the recordset and then
' the connection with the matching helper pair. The host rows written for a report feed the count
' check, the status check against tblStatus, the host-name list and the per-host account save. Two
' routines also set controls on the form: the Remove button's enabled state and the account list
' view.
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    Private Function IsEnumerationEmpty(ByRef strReportName As String, ByRef strGUI As String) As Boolean
        Dim ConnTempScheduleInfo As Object = Nothing
        Dim RsReportsSRs As Object = Nothing
        Dim blnOpenObj1 As Boolean = False
        Dim blnTableFound As Boolean = False
        Dim ExecuteSRs As Boolean
        ' The wait cursor is reset only at the end of the function, so the reset also runs when
        ' the connection fails to open.
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Dim strTableName As String = String.Empty
        ExecuteSRs = True
        ' For MDB the table prefix stays empty and the table is addressed bare. For SQL the prefix
        ' comes from GetTableResName. Any other backend value leaves blnOpenObj1 False, and the
        ' result stays True.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ConnTempScheduleInfo = CreateObject("ADODB.Connection")
            blnOpenObj1 = OpenConnection(ConnTempScheduleInfo, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnOpenObj1 = OpenDBConnectionEx(ConnTempScheduleInfo, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If blnOpenObj1 Then
            RsReportsSRs = CreateObject("ADODB.Recordset")
            ' Counts the host rows stored for this report and object type. The recordset created
            ' on the line above is replaced by the one Execute returns.
            RsReportsSRs = ConnTempScheduleInfo.Execute("Select count(*) as FldCount from [" & strTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " And [Enum Object Type] = " & Quotes(strGUI))
            ' A non-zero State means the recordset is open. Only an open recordset with a count of
            ' exactly 0 makes the result False, so a failed open or an unreadable count leaves it
            ' True.
            If RsReportsSRs.state Then If RsReportsSRs("FldCount").Value = 0 Then ExecuteSRs = False
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(ConnTempScheduleInfo)
            Else
                CloseDBConnectionEx(ConnTempScheduleInfo)
            End If
        End If
        ' Returns True when hosts exist or the check could not run, and False only for a confirmed
        ' empty list.
        IsEnumerationEmpty = ExecuteSRs
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

    End Function

    Private Function AnyHostMissingStatus(ByRef strReportName As String, ByRef strGUI As String, ByRef strCondition As String, ByVal strDatabase As String) As Boolean
        Dim ConnTempScheduleInfo As Object = Nothing
        Dim RsReportsSRs As Object = Nothing
        Dim blnOpenObj As Boolean = False
        Dim blnTableFound As Boolean = False
        AnyHostMissingStatus = False
        Dim strHostName As String
        Dim strTableName As String = String.Empty
        ' Takes the text after the first hyphen: "Reports-Enumeration-UserGroups" gives InStr 8,
        ' and Mid from 9 yields "Enumeration-UserGroups". With no hyphen, InStr is 0 and Mid from
        ' 1 keeps the whole string.
        Dim strExportGroup As String = Mid(strGUI, InStr(strGUI, "-") + 1)
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ConnTempScheduleInfo = CreateObject("ADODB.Connection")
            blnOpenObj = OpenConnection(ConnTempScheduleInfo, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnOpenObj = OpenDBConnectionEx(ConnTempScheduleInfo, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If blnOpenObj Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                RsReportsSRs = CreateObject("ADODB.Recordset")
                blnTableFound = OpenRecordSet(RsReportsSRs, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " And [Enum Object Type] = " & Quotes(strGUI), ConnTempScheduleInfo, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                ' Under MDB the caller's prefix is cleared so tblStatus is queried unprefixed.
                ' Under SQL the strDatabase passed in is kept as the prefix for tblStatus.
                strDatabase = String.Empty
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnTableFound = mGlob.OpenRecordsetEx(ConnTempScheduleInfo, RsReportsSRs, "Select * from [" & strTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " And [Enum Object Type] = " & Quotes(strGUI))
            End If
            If blnTableFound Then
                Do While Not RsReportsSRs.EOF
                    strHostName = RsReportsSRs("Host Name").Value
                    ' Drops everything up to the first backslash, so "DOMAIN\SERVER1" becomes
                    ' "SERVER1". A name without a backslash is used as is.
                    If InStr(strHostName, "\") Then
                        strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                    End If
                    ' The status row is matched on the host as a UNC-style "\\SERVER1" plus the
                    ' export group from above, with strCondition handed to HasData alongside the
                    ' query.
                    If Not HasData("Select * from [" & strDatabase & "tblStatus] where [Src] = " & Quotes("\\" & strHostName) & "  And [ReportName] = " & Quotes(strExportGroup), strCondition) Then
                        AnyHostMissingStatus = True
                        ' One host without status is enough to return True, so the scan stops at
                        ' the first such host. The result is False when every host has a status
                        ' row or no rows were read.
                        Exit Do
                    End If
                    RsReportsSRs.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(RsReportsSRs, True)
                Else
                    CloseRecordsetEx(RsReportsSRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(ConnTempScheduleInfo)
            Else
                CloseDBConnectionEx(ConnTempScheduleInfo)
            End If
        End If

    End Function

    Private Sub LoadHostNamesForEnumeration(ByRef strReportName As String, ByRef strGUI As String)
        Dim ConnTempScheduleInfo As Object = Nothing
        Dim RsReportsSRs As Object = Nothing
        Dim blnOpenObj As Boolean = False
        Dim blnTableFound As Boolean = False
        Dim intArrayCount As Short
        Dim Lastrecord As Boolean
        Dim strHostName As String
        Dim strTableName As String = String.Empty
        Dim ServerListArray() As String = Nothing
        ' The enumerator is created whether or not the connection opens, and it is released at the
        ' end of the routine.
        Dim GObj_Enumerator As NTFSAuditorManager.Enumerator

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ConnTempScheduleInfo = CreateObject("ADODB.Connection")
            blnOpenObj = OpenConnection(ConnTempScheduleInfo, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnOpenObj = OpenDBConnectionEx(ConnTempScheduleInfo, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        GObj_Enumerator = New NTFSAuditorManager.Enumerator
        If blnOpenObj Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                RsReportsSRs = CreateObject("ADODB.Recordset")
                ' A client-side cursor lets RecordCount return the real row count, which the array
                ' size below depends on. A forward-only server cursor can report -1 instead.
                RsReportsSRs.CursorLocation = NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient
                ' Read-only forward-only rows on a client cursor, filtered by report name and
                ' object type.
                blnTableFound = OpenRecordSet(RsReportsSRs, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " And [Enum Object Type] = " & Quotes(strGUI), ConnTempScheduleInfo, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Uses the client cursor location for the same RecordCount reason as the MDB
                ' branch.
                blnTableFound = OpenRecordsetEx_WithLocation(ConnTempScheduleInfo, RsReportsSRs, "Select * from [" & strTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " And [Enum Object Type] = " & Quotes(strGUI), NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
            End If
            If blnTableFound Then
                Lastrecord = RsReportsSRs.EOF
                If Not Lastrecord Then
                    ' Sets the resource and tab on the shared data handler before it is handed to
                    ' the enumerator and before the tables are checked, so both see the same
                    ' context. This is skipped when no host rows exist.
                    GObj_DataHandler.GStr_Resource = "Reports"
                    GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
                    GObj_Enumerator.GObj_DataHandler = GObj_DataHandler
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' Sizes the array to the row count: three rows give indexes 0 to 2. The array
                    ' stays Nothing when the recordset is empty, and the loop below then does not
                    ' run.
                    ReDim ServerListArray(RsReportsSRs.recordcount - 1)
                End If
                Do While Not RsReportsSRs.EOF
                    strHostName = RsReportsSRs("Host Name").Value
                    If InStr(strHostName, "\") Then
                        strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                    End If
                    ' intArrayCount starts at 0 as a Short and advances once per row, so it fills
                    ' the slots in row order.
                    ServerListArray(intArrayCount) = strHostName
                    intArrayCount = intArrayCount + 1
                    RsReportsSRs.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(RsReportsSRs, True)
                Else
                    CloseRecordsetEx(RsReportsSRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(ConnTempScheduleInfo)
            Else
                CloseDBConnectionEx(ConnTempScheduleInfo)
            End If
        End If
        ' The enumerator and the collected host array are both released here. Neither is kept on
        ' the form.
        GObj_Enumerator = Nothing
        ServerListArray = Nothing
    End Sub

    Private Sub LoadAccountTypeFilter(ByRef lvwGroups As System.Windows.Forms.ListView, ByRef strReportID As String, ByRef strTableName As String)
        ' Any runtime error moves on to the next statement, so a failed open or read falls
        ' through. UpdateRemoveButtonState still runs at the end.
        On Error Resume Next
        Dim ConnTempScheduleInfo As Object
        Dim RsReportsSRs As Object
        Dim blnOpenObj As Boolean
        Dim blnTableFound As Boolean
        Dim strFilter As String = String.Empty
        Dim strTable As String
        Dim strHostName As String = String.Empty
        ConnTempScheduleInfo = Nothing
        RsReportsSRs = Nothing
        blnOpenObj = False
        blnTableFound = False
        strTable = String.Empty

        ' Builds a quoted, comma-separated list. "User" is fixed, while the group entries use the
        ' checkbox captions. With User and the local group checked, the list is "'User','<local
        ' caption>',".
        If chkUser.CheckState = System.Windows.Forms.CheckState.Checked Then
            strFilter &= "'User',"
        End If
        If chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            strFilter &= "'" & chkGlobalGroup.Text & "',"
        End If
        If chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            strFilter &= "'" & chkLocalGroup.Text & "',"
        End If
        ' Trims the trailing comma. When nothing is checked, the string stays empty.
        If Not ISEmpty(strFilter) Then strFilter = Strings.Left(strFilter, Len(strFilter) - 1)
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ConnTempScheduleInfo = CreateObject("ADODB.Connection")
            blnOpenObj = OpenConnection(ConnTempScheduleInfo, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnOpenObj = OpenDBConnectionEx(ConnTempScheduleInfo, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTable = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If blnOpenObj Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                RsReportsSRs = CreateObject("ADODB.Recordset")
                ' The object type is fixed to "Reports-Enumeration-UserGroups" here, unlike the
                ' routines above that take it as a parameter.
                blnTableFound = OpenRecordSet(RsReportsSRs, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportID) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-UserGroups"), ConnTempScheduleInfo, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnTableFound = mGlob.OpenRecordsetEx(ConnTempScheduleInfo, RsReportsSRs, "Select * from [" & strTable & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportID) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-UserGroups"))
            End If
            If blnTableFound Then
                Do While Not RsReportsSRs.EOF
                    ' Reads each host name and strips any domain prefix, in the same way as the
                    ' other host loops.
                    strHostName = RsReportsSRs("Host Name").Value
                    If InStr(strHostName, "\") Then
                        strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                    End If
                    RsReportsSRs.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(RsReportsSRs, True)
                Else
                    CloseRecordsetEx(RsReportsSRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(ConnTempScheduleInfo)
            Else
                CloseDBConnectionEx(ConnTempScheduleInfo)
            End If
        End If
        ' Runs on every path, so the Remove button reflects the selected-accounts list even if
        ' loading failed.
        Call UpdateRemoveButtonState()
    End Sub

    ''' <summary>
    ''' strDbName is used directly as the connection target rather than being resolved through
    ''' DbName or SingleSQLDbName. strTableName supplies the SQL prefix.
    ''' </summary>
    Private Sub LoadSelectedAccountsFromDb(ByRef lvwGroups As System.Windows.Forms.ListView, ByRef strReportID As String, ByRef strDbName As String, ByVal strTableName As String)
        Dim ConnTempScheduleInfo As Object
        Dim RsReportsSRs As Object
        Dim blnOpenObj As Boolean
        Dim blnTableFound As Boolean
        ConnTempScheduleInfo = Nothing
        RsReportsSRs = Nothing
        blnOpenObj = False
        blnTableFound = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ConnTempScheduleInfo = CreateObject("ADODB.Connection")
                blnOpenObj = OpenConnection(ConnTempScheduleInfo, strDbName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpenObj = OpenDBConnectionEx(ConnTempScheduleInfo, strDbName)
            End If
            If blnOpenObj Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    RsReportsSRs = CreateObject("ADODB.Recordset")
                    blnTableFound = OpenRecordSet(RsReportsSRs, "Select * from [tblAccountsList] where [ReportID] = " & Quotes(strReportID), ConnTempScheduleInfo, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnTableFound = mGlob.OpenRecordsetEx(ConnTempScheduleInfo, RsReportsSRs, "Select * from [" & strTableName & "tblAccountsList] where [ReportID] = " & Quotes(strReportID))
                End If
                If blnTableFound Then
                    Do While Not RsReportsSRs.EOF
                        ' An account already shown in the list view is skipped, so repeated loads
                        ' or duplicate rows do not add it twice.
                        If Not ListItemPresent(lvwGroups, RsReportsSRs("Account Name").Value.ToString) Then
                            ' The item key is the lower-cased account name, the text keeps the
                            ' stored casing, and the Tag carries the ServerName column for later
                            ' use.
                            lvwGroups.Items.Add(LCase(RsReportsSRs("Account Name").Value), RsReportsSRs("Account Name").Value, "").Tag = RsReportsSRs("ServerName").Value
                        End If
                        RsReportsSRs.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call CloseRecordset(RsReportsSRs, True)
                    Else
                        CloseRecordsetEx(RsReportsSRs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(ConnTempScheduleInfo)
                Else
                    CloseDBConnectionEx(ConnTempScheduleInfo)
                End If
            End If
            ' The button is enabled only when lvwGroups has items. This runs even when the
            ' connection failed to open.
            If lvwGroups.Items.Count > 0 Then
                cmdRemoveAccntFromList.Enabled = True
            Else
                cmdRemoveAccntFromList.Enabled = False
            End If
        Catch ex As Exception
            ' Any exception is logged through Err and swallowed, so the caller continues with
            ' whatever rows were added.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "LoadSelectedAccountsFromDB")
        End Try
    End Sub

    Private Sub SaveSelectedAccounts(ByVal strReportSerialNum As String, ByVal strReportID As String, ByVal strDbName As String, ByVal strTableName As String)
        Dim ConnTempScheduleInfo As Object
        Dim RsReportsSRs As Object
        Dim blnOpenObj As Boolean
        Dim blnTableFound As Boolean
        ConnTempScheduleInfo = Nothing
        RsReportsSRs = Nothing
        blnOpenObj = False
        blnTableFound = False
        Dim strHostName As String = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ConnTempScheduleInfo = CreateObject("ADODB.Connection")
            blnOpenObj = OpenConnection(ConnTempScheduleInfo, strDbName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnOpenObj = OpenDBConnectionEx(ConnTempScheduleInfo, strDbName)
        End If
        If blnOpenObj Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                RsReportsSRs = CreateObject("ADODB.Recordset")
                ' Filters on report name only, so every host row for the report is used whatever
                ' its object type.
                blnTableFound = OpenRecordSet(RsReportsSRs, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportID), ConnTempScheduleInfo, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnTableFound = mGlob.OpenRecordsetEx(ConnTempScheduleInfo, RsReportsSRs, "Select * from [" & strTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportID))
            End If
            If blnTableFound Then
                Do While Not RsReportsSRs.EOF
                    strHostName = RsReportsSRs("Host Name").Value
                    ' Saves the current lvwSelectedAccounts list once for each host row, with that
                    ' row's raw host name including any domain prefix.
                    SaveAccountsList(lvwSelectedAccounts, strReportSerialNum, strReportID, strHostName, strDbName, strTableName)
                    RsReportsSRs.MoveNext()
                Loop
                ' The reuse choice is stored in user settings only when the host query succeeded.
                My.Settings.ReuseEnumeration = chkUsethisEnum.Checked
                My.Settings.Save()
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(RsReportsSRs, True)
                Else
                    CloseRecordsetEx(RsReportsSRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call CloseConnection(ConnTempScheduleInfo)
            Else
                CloseDBConnectionEx(ConnTempScheduleInfo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies an item's key, its text and its second column into hostList. The source item must
    ''' have at least two sub-items, or reading SubItems(1) throws.
    ''' </summary>
    Private Sub AppendToHostList(ByRef hostList As System.Windows.Forms.ListView, ByRef item As System.Windows.Forms.ListViewItem)
        Dim I As System.Windows.Forms.ListViewItem
        I = hostList.Items.Add(item.Name, item.Text, "")

        ' Updates a second column if the new item already has one. Otherwise it inserts one at
        ' index 1 holding the source's second-column text.
        If I.SubItems.Count > 1 Then
            I.SubItems.Item(1).Text = item.SubItems(1).Text
        Else
            I.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, item.SubItems(1).Text))
        End If

    End Sub

    ''' <summary>
    ''' Enables Remove only while lvwSelectedAccounts holds at least one item.
    ''' </summary>
    Private Sub UpdateRemoveButtonState()
        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If
    End Sub

End Class
End Namespace
