' Restores saved schedule selections onto the form's enterprise tree and saves report host lists,
' using either an Access file or a SQL back end whose table names take a prefix from the data
' handler. The two restore methods follow one pattern. Each shows a wait cursor, freezes painting,
' opens the tblSchedules rows for one schedule tab, then checks or toggles tree nodes for each
' row. After each change it replays a node click through HandleNodeMouseClick, so the form's click
' handling runs on the new state. Both clear _isRecordLoading before walking rows and unfreeze
' painting at the end. SaveReportHostSelection writes one row per top-level host node for every
' top-level report node and records each report's host input option.
Namespace ReportScheduling
Partial Friend Class DomainTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With useScanOption False, each schedule row only selects the node whose text equals its Src
    ''' Name. With it True, the domain's scan option decides: 0 selects the domain by text, while
    ''' any other value walks that domain's hosts from tblDomainSummaryHostsList and flips each host
    ''' node. On Error Resume Next makes a failing step fall through to the next statement, so the
    ''' unlock and cursor reset at the end are still reached.
    ''' </summary>
    Private Sub ApplyScheduleChecks(ByRef hostTree As Object, ByVal scheduleTab As String, ByVal useScanOption As Boolean)
        On Error Resume Next
        Dim isConnected As Boolean
        Dim scanOption As Short
        Dim connection As Object = Nothing, scheduleRs As Object = Nothing, hostRs As Object = Nothing
        Dim isScheduleOpen As Boolean, isHostOpen As Boolean
        Dim hostNode As TreeNode = Nothing
        isConnected = False
        isScheduleOpen = False
        isHostOpen = False
        Dim nodeKey, sql As String
        ' Stays empty on Access, so the same SQL text then names the plain table.
        Dim tablePrefix As String = String.Empty

        Cursor.Current = Cursors.WaitCursor
        ' Freezes painting of the form while many nodes change; LockWindowUpdate(Nothing) at the
        ' end releases it.
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
        ' Access opens a fresh ADODB connection to the TempScheduleInfo file; other back ends use
        ' OpenDBConnectionEx and also fetch the table prefix.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
            connection = CreateObject("ADODB.Connection")
            isConnected = DatabaseHelper.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected = True Then
            sql = "Select * from [" + tablePrefix + "tblSchedules] where [STab] = " + DatabaseHelper.Quotes(scheduleTab)
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                scheduleRs = CreateObject("ADODB.Recordset")
                isScheduleOpen = DatabaseHelper.OpenRecordSet(scheduleRs, sql, connection, DatabaseHelper.CursorType.adOpenDynamic, DatabaseHelper.LockType.adLockPessimistic)
            Else
                isScheduleOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, scheduleRs, sql)
            End If
            If isScheduleOpen = True Then
                _isRecordLoading = False
                If Not scheduleRs.EOF Then
                    If useScanOption = True Then
                        Do While Not scheduleRs.EOF
                            scanOption = DatabaseHelper.GetDomainScanOption(scheduleRs("Src Name").value, scheduleTab, "", True)
                            ' A scan option of 0 is handled by selecting the domain node as a
                            ' whole; any other value leads to the per-host walk below.
                            If scanOption = 0 Then
                                Me.SelectNodeByText(scheduleRs("Src Name").value, True)
                            Else
                                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                                    hostRs = CreateObject("ADODB.Recordset")
                                    ' The Access query names the hosts table without a prefix,
                                    ' matching tablePrefix being empty on that back end.
                                    isHostOpen = DatabaseHelper.OpenRecordSet(hostRs, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " + DatabaseHelper.Quotes(scheduleRs("Src Name").value), connection, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockReadOnly)
                                Else
                                    isHostOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, hostRs, "Select [Domain Name], [Host Name] from [" + tablePrefix + "tblDomainSummaryHostsList] where [Domain Name] = " + DatabaseHelper.Quotes(scheduleRs("Src Name").value))
                                End If
                                If isHostOpen = True Then
                                    Do While Not hostRs.EOF
                                        ' Builds the key searched for in both trees: D, the
                                        ' domain, a backslash and the host, so domain CORP and
                                        ' host SRV1 give DCORP\SRV1.
                                        nodeKey = "D" & hostRs("Domain Name").value & "\" & hostRs("Host Name").value
                                        ' Reset on every pass because an empty Find result makes
                                        ' the (0) index raise. On Error Resume Next then skips the
                                        ' assignment, and without the reset the previous host's
                                        ' node would be unchecked instead.
                                        hostNode = Nothing
                                        hostNode = hostTree.Nodes.Find(nodeKey, True)(0)
                                        ' A match in hostTree is unchecked there; with no match,
                                        ' the domain node in this form is selected by its text.
                                        If hostNode Is Nothing = False Then
                                            hostNode.Checked = False
                                        Else
                                            Me.SelectNodeByText(hostRs("Domain Name").value, False)
                                        End If
                                        ' Inverts the node's current Checked state rather than
                                        ' setting it, so applying the same schedule twice returns
                                        ' the node to where it started.
                                        tvwEnterprise.Nodes.Find(nodeKey, True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(nodeKey, True)(0).Checked = False, True, False)
                                        ' Replays a click on that node with no mouse button and
                                        ' zero clicks and coordinates, so HandleNodeMouseClick
                                        ' acts on the new Checked state.
                                        Me.HandleNodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(nodeKey, True)(0), MouseButtons.None, Nothing, Nothing, Nothing))
                                        hostRs.MoveNext()
                                    Loop
                                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                                        DatabaseHelper.CloseRecordset(hostRs, True)
                                    Else
                                        DatabaseHelper.CloseRecordsetEx(hostRs)
                                    End If
                                End If
                            End If
                            scheduleRs.MoveNext()
                        Loop
                    Else
                        Do While Not scheduleRs.EOF
                            Me.SelectNodeByText(scheduleRs("Src Name").value, True)
                            scheduleRs.MoveNext()
                        Loop
                    End If
                End If
                DatabaseHelper.CloseRecordset(scheduleRs, True)
            End If
            DatabaseHelper.CloseConnection(connection)
        End If
        DatabaseHelper.LockWindowUpdate(Nothing)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Each Src Name in the schedule rows is used, after Trim, directly as a tvwEnterprise node
    ''' key. That node's Checked state is inverted and the click replayed, as ApplyScheduleChecks
    ''' does for hosts. First, the domain part of the name is selected by text. Here the recordset
    ''' and connection are each closed with the call matching the back end.
    ''' </summary>
    Private Sub ToggleScheduleHostChecks(ByRef targetTree As Object, ByRef scheduleTab As String, ByRef isChecked As Boolean)
        On Error Resume Next
        Dim isConnected As Boolean
        Dim connection As Object = Nothing, scheduleRs As Object = Nothing
        Dim isScheduleOpen As Boolean
        Dim selectedNode As TreeNode = Nothing
        isConnected = False
        isScheduleOpen = False
        Dim sql As String
        Dim tablePrefix As String = String.Empty

        Cursor.Current = Cursors.WaitCursor
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
            connection = CreateObject("ADODB.Connection")
            isConnected = DatabaseHelper.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected = True Then
            sql = "Select * from [" + tablePrefix + "tblSchedules] where [STab] = " + DatabaseHelper.Quotes(scheduleTab)
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                scheduleRs = CreateObject("ADODB.Recordset")
                isScheduleOpen = DatabaseHelper.OpenRecordSet(scheduleRs, sql, connection, DatabaseHelper.CursorType.adOpenDynamic, DatabaseHelper.LockType.adLockPessimistic)
            Else
                isScheduleOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, scheduleRs, sql)
            End If
            If isScheduleOpen = True Then
                _isRecordLoading = False
                If Not scheduleRs.EOF Then
                    Do While Not scheduleRs.EOF
                        If selectedNode Is Nothing = False Then
                            selectedNode.ImageKey = "unchecked"
                            selectedNode.SelectedImageKey = "unchecked"
                        Else
                            ' Takes the text between the first character and the first backslash.
                            ' For DCORP\SRV1, InStr gives 6, so Mid reads 4 characters from
                            ' position 2 and returns CORP. A name without a backslash gives a
                            ' negative length, Mid raises, and execution moves on without
                            ' selecting.
                            Me.SelectNodeByText(Mid(scheduleRs("Src Name").value, 2, InStr(scheduleRs("Src Name").value, "\") - 2), False)
                        End If
                        ' Inverts rather than sets, so running the same tab twice undoes the first
                        ' run.
                        tvwEnterprise.Nodes.Find(Trim(scheduleRs("Src Name").value), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(scheduleRs("Src Name").value), True)(0).Checked = True, False, True)
                        Me.HandleNodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(scheduleRs("Src Name").value), True)(0), MouseButtons.None, Nothing, Nothing, Nothing))
                        scheduleRs.MoveNext()
                    Loop
                End If
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                    DatabaseHelper.CloseRecordset(scheduleRs, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(scheduleRs)
                End If
            End If
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                DatabaseHelper.CloseConnection(connection)
            Else
                DatabaseHelper.CloseDBConnectionEx(connection)
            End If
        End If
        DatabaseHelper.LockWindowUpdate(Nothing)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Without an On Error handler, any failing database call raises to the caller. A back end that
    ''' is neither Access nor MSSQL leaves isConnected False, so nothing is written. Only the
    ''' top-level nodes of both trees are read, and every report receives the same host list, keyed
    ''' by node Name: 3 report nodes and 5 host nodes give 15 rows.
    ''' </summary>
    Private Sub SaveReportHostSelection(ByRef reportTree As Object, ByRef hostTree As Object, ByRef enumObjectType As String)
        Dim isConnected As Boolean
        Dim reportIndex As Short, hostIndex As Short
        Dim connection As Object = Nothing, hostRs As Object = Nothing
        Dim isHostOpen As Boolean, nodeName As String
        Dim reportName As String = String.Empty
        isConnected = False
        isHostOpen = False
        Dim tablePrefix As String = String.Empty
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
            connection = CreateObject("ADODB.Connection")
            isConnected = DatabaseHelper.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MSSQL Then
            isConnected = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected = True Then
            For reportIndex = 0 To reportTree.Nodes.Count - 1
                reportName = reportTree.Nodes(reportIndex).name
                ' Old rows for this report and object type are deleted first, so saving again
                ' replaces the host list instead of adding duplicates.
                connection.Execute("Delete from [" + tablePrefix + "tblHostsListForObjectEnum] where [Report Name] = " + DatabaseHelper.Quotes(reportName) + " and [Enum Object Type] = " + DatabaseHelper.Quotes(enumObjectType), , adExecuteNoRecords)

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                    hostRs = CreateObject("ADODB.Recordset")
                    ' The 1=2 condition matches no row, so the recordset opens empty but with the
                    ' table's columns, ready for AddNew without loading existing rows.
                    isHostOpen = DatabaseHelper.OpenRecordSet(hostRs, "Select * from tblHostsListForObjectEnum where 1=2", connection, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic)
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MSSQL Then
                    isHostOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, hostRs, "Select * from [" + tablePrefix + "tblHostsListForObjectEnum] where 1=2")
                End If
                If isHostOpen = True Then
                    For hostIndex = 0 To hostTree.Nodes.Count - 1
                        nodeName = hostTree.Nodes(hostIndex).Name
                        ' Each host node becomes one row holding its Name, the report Name and
                        ' enumObjectType; Update writes it before the next AddNew.
                        hostRs.AddNew()
                        hostRs("Host Name") = nodeName
                        hostRs("Report Name") = reportName
                        hostRs("Enum Object Type") = enumObjectType
                        hostRs.Update()
                    Next hostIndex
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                        DatabaseHelper.CloseRecordset(hostRs, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(hostRs)
                    End If
                End If
                ' Saves the option under the Name of every report node, as the hosts above are
                ' saved.
                DatabaseHelper.SaveReportHostInputOption(reportName, Nothing, True, ReportConstants.HostInputOption2.HostInputOptionFromNetwork, Nothing, Nothing)
            Next reportIndex
            ' Closes with the call that matches how the connection was opened above.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorManager.BackEndDBType.MsAccess Then
                DatabaseHelper.CloseConnection(connection)
            Else
                DatabaseHelper.CloseDBConnectionEx(connection)
            End If
        End If
    End Sub
End Class
End Namespace
