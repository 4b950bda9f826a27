' Builds WinForms tree views from the auditor's stored profile and domain data, and stores one
' report's host-input setting. FillTreeWithScanProfileComputers walks the saved scan profiles,
' then each profile's domains, then each domain's computers, and adds profile and computer nodes
' under a SCANROOT node. While it runs, it holds mGlob.Processing True and suspends repainting of
' the form. PopulateDomainNodes reads the domain table and adds one node per domain; if HasData
' finds the table empty, an ARKInfo object fills it first. PopulateDomainNodes and
' SaveReportHostInputOption pick their table names and their open and close helpers from
' ADConnectionManager.BackEndDatabase. SaveReportHostInputOption deletes a report's stored
' host-input rows and writes new ones only for the scan-profile option.
Imports NTFSAuditorCommon

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form
#Region "NEW3 Fill Tree with domain list - n* and Fill Compuetar List - n*"
    ''' <summary>
    ''' Nodes are added only when ABWithRoot is False; with its default of True, the loops still
    ''' make every profile, domain and computer lookup but add nothing. ABOnlyDomains is not read
    ''' here. Because rsProfiles, rsDomaindata and rsComputerData1 are walked from 0 to UBound, each
    ''' lookup must hand back a zero-based array.
    ''' </summary>
    Sub FillTreeWithScanProfileComputers(ByRef ATTreeView As System.Windows.Forms.TreeView,
                                         ByRef ABOnlyDomains As Boolean,
                                         Optional ByRef ABWithRoot As Boolean = True,
                                         Optional ByRef AStr_SelPict As String = "computers",
                                         Optional ByRef AB_Forced As Boolean = False)
        Dim LocNode As New System.Windows.Forms.TreeNode
        Dim ltvNode1 As New System.Windows.Forms.TreeNode
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()

        ' Repainting of the whole form is suspended while nodes are added and released with
        ' LockWindowUpdate(0) at the end; mGlob.Processing stays True for the same span.
        DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Dim rsProfiles As Object
        rsProfiles = Nothing
        mGlob.Processing = True
        Dim AI As Int16, J As Integer, J1 As Integer
        ' Without AB_Forced, existing nodes are kept and the ContainsKey checks below stop
        ' duplicates, so a repeated call only adds what is new.
        If AB_Forced Then ATTreeView.Nodes.Clear()
        Dim sError As String
        sError = "NTFSSecurityAuditorErrorLog.Log"
        Dim rsDomaindata As Object, Connection As Object

        Dim rsComputerData1 As Object, cnComputerData1 As Object
        Dim strProfileName As String
        ' GetSavedProfiles fills rsProfiles with profile names; if it returns False, the tree is
        ' left unchanged and only the closing steps run.
        If DomainScanFunctions.GetSavedProfiles(rsProfiles, mGlob.CurrentPath(sError, True), mGlob.CurrentPathNew("", True)) Then

            For AI = 0 To UBound(rsProfiles)
                ' Reset for each profile so that the IsNothing checks test this profile's lookups,
                ' not values left from the previous profile.
                rsComputerData1 = Nothing
                rsDomaindata = Nothing
                Connection = Nothing
                cnComputerData1 = Nothing
                strProfileName = String.Empty
                strProfileName = rsProfiles(AI)
                If GetDomainListForScanProfile(strProfileName, rsDomaindata, Connection) Then
                    If Not IsNothing(rsDomaindata) Then
                        For J = 0 To UBound(rsDomaindata)
                            If GetComputerListForScanProfile(strProfileName, rsDomaindata(J), rsComputerData1, cnComputerData1) Then
                                If Not IsNothing(rsComputerData1) Then
                                    For J1 = 0 To UBound(rsComputerData1)
                                        'MAIN PART - CREATE PROFILE COMPUTER LIST
                                        If Not ABWithRoot Then
                                            ' Tree shape is SCANROOT, then the profile name (image
                                            ' AStr_SelPict), then the computer name. Keys equal
                                            ' the shown names, and TreeNodeCollection key lookups
                                            ' ignore case, so PC1 and pc1 in one profile share a
                                            ' node.
                                            If Not ATTreeView.Nodes.ContainsKey("SCANROOT") Then ATTreeView.Nodes.Add("SCANROOT", "Scan Profile (Computers)")
                                            If Not ATTreeView.Nodes("SCANROOT").Nodes.ContainsKey(rsProfiles(AI)) Then ltvNode1 = ATTreeView.Nodes("SCANROOT").Nodes.Add(rsProfiles(AI), rsProfiles(AI), AStr_SelPict, AStr_SelPict)
                                            ' The check is made per profile node, so a computer
                                            ' listed under two domains of the same profile appears
                                            ' once, while the same computer in two profiles
                                            ' appears under each.
                                            If Not ATTreeView.Nodes("SCANROOT").Nodes.Item(rsProfiles(AI)).Nodes.ContainsKey(rsComputerData1(J1)) Then
                                                Dim ltvNode2 As New System.Windows.Forms.TreeNode
                                                ltvNode2 = ATTreeView.Nodes("SCANROOT").Nodes.Item(rsProfiles(AI)).Nodes.Add(rsComputerData1(J1), rsComputerData1(J1))
                                                ltvNode2.Tag = "scanserver"
                                                ' The dummy #SHARE# child gives the computer node an
                                                ' expand sign even though it has no real children
                                                ' yet.
                                                ltvNode2.Nodes.Add("#SHARE#", "Searching for shares.....")
                                            End If


                                        End If


                                    Next
                                End If
                            End If
                        Next
                    End If
                End If

            Next AI
        End If
        If ABWithRoot Then
            If Not LocNode Is Nothing Then
                LocNode.Expand()
                ATTreeView.SelectedNode = LocNode
            End If
        End If
        mGlob.Processing = False
        DomainScanFunctions.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Always returns True: bResult is never changed, and both the early return and the error path
    ''' return it. With ABWithRoot (and not ABOnlyDomains), domains go under ATTreeView.Nodes(0),
    ''' which must already exist; otherwise they go at the top level. strTagString is the image key
    ''' for new domain nodes.
    ''' </summary>
    Private Function PopulateDomainNodes(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef strTagString As String, ByRef BReloadDomains As Boolean) As Boolean
        On Error GoTo LERR
        Dim RecordSet As Object, Connection As Object
        Dim LocNode As New System.Windows.Forms.TreeNode

        Dim strSQL As String = String.Empty
        Dim LocAdoRecordSet As Object, LocAdoRecordSet1 As Object, LocAdoConnection As Object

        LocAdoRecordSet = Nothing : LocAdoConnection = Nothing
        Dim blnReturn As Boolean = False, blnRes As Boolean = False, bResult = True

        ' Reloading zaps the domain and server tables before the query is chosen, so the HasData
        ' check below decides afresh whether ARKInfo must refill them.
        If BReloadDomains Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                mGlob.Zap("tblDomains", mGlob.CurrentPath("ARKMain.lst", True), "")
                mGlob.Zap("tblServers", mGlob.CurrentPath("ARKMain.lst", True), "")
                strSQL = "Select * from [tblDomains]"
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                mGlob.ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                strSQL = "Select * from [MainDBtblDomains]"
            End If
        Else
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                strSQL = "Select * from [tblDomains]"
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                strSQL = "Select * from [MainDBtblDomains]"
            End If
        End If
        ' When HasData reports no rows, an ARKInfo COM object is run. For MDB it is pointed at
        ' ARKMain.lst; for SQL it is given a recordset on MainDBtblDomains opened with 'where
        ' 1=2', which returns the columns but no rows.
        If Not mGlob.HasData(strSQL, CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL, "NTFSSecurityAuditor-" & My.Computer.Name, mGlob.CurrentPath("ARKMain.lst", True)))) Then

            If strTagString = "greencomputer" Then
                ' TreeLastRefreshed is stamped only for the 'greencomputer' tag, and only when the
                ' domains had to be fetched.
                mGlob.TreeLastRefreshed = Now()
            End If
            LocAdoRecordSet1 = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            LocAdoRecordSet1.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                LocAdoRecordSet1.IsMDB = True
            Else
                LocAdoRecordSet1.IsMDB = False
                If Not mGlob.GetSQLRecordSet(LocAdoConnection, LocAdoRecordSet, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then
                    ' If the SQL recordset cannot be opened, the method returns True without
                    ' reading any domains.
                    Return bResult
                End If
                LocAdoRecordSet1.rsSQLConnct = LocAdoRecordSet
            End If
            LocAdoRecordSet1.GetDomainList(mGlob.CurrentPath("ARKMain.lst", True))
            ' The SQL helper objects are closed here and again in the cleanup block.
            If Not ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordsetEx(LocAdoRecordSet)
                mGlob.CloseDBConnectionEx(LocAdoConnection)
            End If
            LocAdoRecordSet1 = Nothing
        End If

        ' The names are swapped: RecordSet holds the ADODB.Connection and Connection holds the
        ' ADODB.Recordset, and every later call uses them that way.
        RecordSet = CreateObject("ADODB.Connection")
        Connection = CreateObject("ADODB.Recordset")

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            RecordSet = CreateObject("ADODB.Connection")
            Connection = CreateObject("ADODB.Recordset")
            blnRes = mGlob.OpenConnection(RecordSet, _dataHandler.DbName("DomainList"))
            If blnRes Then
                blnReturn = mGlob.OpenRecordSet(Connection, "Select * from [tblDomains]", RecordSet, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            End If

        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            blnRes = mGlob.OpenDBConnectionEx(RecordSet, _dataHandler.SingleSQLDbName("DomainList"))
            If blnRes Then
                blnReturn = mGlob.OpenRecordsetEx(RecordSet, Connection, "Select * from [MainDBtblDomains]")
            End If
        End If

        If blnRes Then
            If blnReturn Then
                While Not Connection.EOF
                    If Not ABOnlyDomains Then
                        If ABWithRoot Then
                            ' Domain nodes under the root are keyed by domain name, so later rows
                            ' and later calls find and reuse an existing node instead of adding
                            ' another.
                            If Not ATTreeView.Nodes(0).Nodes.ContainsKey(Connection("Domain Name").Value) Then
                                LocNode = ATTreeView.Nodes(0).Nodes.Add(Connection("Domain Name").Value, Connection("Domain Name").Value,
                                                                         strTagString, strTagString)
                            Else
                                LocNode = ATTreeView.Nodes(0).Nodes(CStr(Connection("Domain Name").Value))
                            End If
                        Else
                            If Not ATTreeView.Nodes.ContainsKey(Connection("Domain Name").Value) Then
                                ' Top-level nodes are added with an empty key; ContainsKey can
                                ' only match them once Name is assigned further down.
                                LocNode = ATTreeView.Nodes.Add("", Connection("Domain Name").Value,
                                                                strTagString, strTagString)
                            Else
                                LocNode = ATTreeView.Nodes(CStr(Connection("Domain Name").Value))
                            End If
                        End If

                    Else
                        If Not ATTreeView.Nodes.ContainsKey(Connection("Domain Name").Value) Then
                            LocNode = ATTreeView.Nodes.Add("", Connection("Domain Name").Value,
                                                      strTagString, strTagString)
                        Else
                            LocNode = ATTreeView.Nodes(CStr(Connection("Domain Name").Value))
                        End If
                    End If
                    If Not ABOnlyDomains Then
                        ' Each domain node gets a single 'Searching computers...' placeholder with
                        ' the 'torch' image, even when the node is reused.
                        If Not (LocNode.Nodes.ContainsKey("Searching computers...")) Then
                            LocNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")

                        End If
                        ' On the frmChooseComputers form, domain nodes are named with a 'D'
                        ' prefix, so domain CORP gets the Name DCORP; elsewhere Name equals the
                        ' text.
                        If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                            LocNode.Name = "D" & LocNode.Text
                        Else
                            LocNode.Name = LocNode.Text
                        End If

                    Else
                        LocNode.Name = LocNode.Text
                    End If
                    Connection.MoveNext()
                End While
            End If
        End If
' Reached after the loop and, through Resume, after any error. For SQL it also closes the ARKInfo
' helper recordset and connection, which stay Nothing when the table already had data.
LERR_:
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(Connection, True)
            mGlob.CloseConnection(RecordSet)
        Else
            mGlob.CloseRecordsetEx(Connection)
            mGlob.CloseDBConnectionEx(RecordSet)
            mGlob.CloseRecordsetEx(LocAdoRecordSet)
            mGlob.CloseDBConnectionEx(LocAdoConnection)
        End If

        Return bResult
LERR:
        ' Errors are logged under 'mGlob' and 'GetDomainEx', then the cleanup runs, and the caller
        ' still gets True.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainEx")
        Resume LERR_
    End Function


    ''' <summary>
    ''' Deletes the report's stored host-input rows, then writes new ones through
    ''' SetReportHostInputOption only for HostInputOptionFromScanProfile; for any other option the
    ''' rows are just removed.
    ''' </summary>
    Public Shared Sub SaveReportHostInputOption(ByRef strReportName As String, ByRef strTaskName As String, ByRef blnFromSchedule As Boolean, ByRef ReportHostInputOption As mVariables.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As mVariables.ScanProfileTypeEnum)
        Dim strTableName As String
        Dim strDBName As String
        Dim strSQL As String
        Dim strResTable As String = String.Empty
        ' Scheduled reports use the TempScheduleInfo store and all others use Schedule. Only SQL
        ' gets a table-name prefix from GetTableResName; for MDB, strResTable stays empty, which
        ' gives [tblReportHostInputSettings].
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If blnFromSchedule Then
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule Then
                strResTable = _dataHandler.GetTableResName("TempScheduleInfo")
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strResTable = _dataHandler.GetTableResName("Schedule")
                strDBName = _dataHandler.SingleSQLDbName("Schedule")
            End If
        End If

        strTableName = "[" & strResTable & "tblReportHostInputSettings]"
        strSQL = "[Report Name] = " & DomainScanFunctions.Quotes(strReportName)
        ' Example: for report Perms, not scheduled, the criteria are '[Report Name] = ' plus the
        ' quoted name plus ' AND [TaskName] IS NULL'. When scheduled with an empty task name, no
        ' TaskName term is added, so rows for every task of that report match.
        If blnFromSchedule Then
            If Not DomainScanFunctions.ISEmpty(strTaskName) Then
                strSQL = strSQL & " And [TaskName] = " & DomainScanFunctions.Quotes(strTaskName)
            End If
        Else
            strSQL = strSQL & " AND [TaskName] IS NULL"
        End If
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            Call mGlob.Zap(strTableName, strDBName, strSQL)
        Else
            Call mGlob.ZapSQLTable(strTableName, strDBName, strSQL)
        End If
        If ReportHostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
            Call SetReportHostInputOption(strReportName, strTaskName, blnFromSchedule, ReportHostInputOption, strProfileName, ScanProfileType)
        End If
    End Sub
#End Region
End Class
End Namespace
