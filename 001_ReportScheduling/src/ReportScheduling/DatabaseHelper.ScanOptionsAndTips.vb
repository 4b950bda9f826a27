' Builds a form caption from the current resource and tree selection, reads the taskbar height
' through shell32, stores a show-tips flag and per-domain scan options, and counts or sets the
' check state of a tree node's direct children. Each database method branches on
' ADConnectionManager.BackEndDatabase: for MDB it opens ADODB COM objects on a plain table name,
' otherwise it uses OpenDBConnectionEx and OpenRecordsetEx on a bracketed name prefixed by
' GetTableResName. GObj_DataHandler supplies the resource, domain, host and database names that
' these methods share. SetDomainScanOption deletes matching rows before adding one, and
' GetDomainScanOption reads back the first matching row.
Option Strict Off
Option Explicit On
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports System.Security.AccessControl
Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' AFrm is late bound, so it must expose tabMode, tvwEnterprise, ReportHeaderName, Text and
    ''' Name. The caption is "&lt;resource label&gt; - &lt;tab text&gt;", and a domain or host
    ''' suffix in parentheses is added only when a tree node is selected.
    ''' </summary>
    Public Sub SetCaption(ByRef AFrm As Object, Optional ByRef ABForced As Boolean = False)
        With AFrm
            ' Selecting the first tab keeps the later .Selectedtab.Text reads from failing on
            ' Nothing. This needs at least one tab page to exist.
            If .tabMode.Selectedtab Is Nothing Then
                .tabMode.SelectedTab = .tabMode.tabpages(0)
            End If
            ' The three resources kept out here go to the Else branch, where the label is the
            ' resource name with its last character dropped.
            If GObj_DataHandler.GStr_Resource <> "SystemInfos" And GObj_DataHandler.GStr_Resource <> "Registrys" And GObj_DataHandler.GStr_Resource <> "EnvironmentInfos" Then
                If GObj_DataHandler.GStr_Resource = "Users" Then 'Exclude For Users
                    .Text = "Users and Groups - " & Trim(.tabMode.Selectedtab.Text)
                ElseIf GObj_DataHandler.GStr_Resource = "Resources" Then 'Exclude For Resources
                    .Text = "Shares and Resources - " & Trim(.tabMode.Selectedtab.Text)
                Else
                    .Text = GObj_DataHandler.GStr_Resource & " - " & Trim(.tabMode.Selectedtab.Text)
                End If
            Else
                If GObj_DataHandler.GStr_Resource = "SystemInfos" Then
                    ' With a tab titled "General", "SystemInfos" (length 11) is cut to Left(…, 10)
                    ' = "SystemInfo", which gives "SystemInfo - General".
                    .Text = Left(GObj_DataHandler.GStr_Resource, Len(GObj_DataHandler.GStr_Resource) - 1) & " - " & Trim(.tabMode.Selectedtab.Text)
                Else
                    ' ABForced clears the tab text only for Registrys and EnvironmentInfos. The
                    ' caption then ends in " - ", for example "Registry - ".
                    If ABForced Then
                        .tabMode.Selectedtab.Text = ""
                    End If
                    .Text = Left(GObj_DataHandler.GStr_Resource, Len(GObj_DataHandler.GStr_Resource) - 1) & " - " & Trim(.tabMode.Selectedtab.Text)
                End If
            End If
            ' The report header takes the caption before the domain or host suffix is appended.
            .ReportHeaderName = .text
            If Not .tvwEnterprise.SelectedNode Is Nothing Then
                ' This runs before GStr_Domain and GStr_Host are read for the suffix below.
                SetDomain_Host(.tvwEnterprise, GObj_DataHandler.GStr_Resource)
                ' Forms other than frmRegistry prefer the domain and fall back to the host when
                ' the domain is empty. For example, domain "" and host "PC1" give " (PC1)".
                ' frmRegistry does the reverse.
                If AFrm.Name <> "frmRegistry" Then
                    .Text = .Text & " (" & IIf(Len(GObj_DataHandler.GStr_Domain) <> 0, GObj_DataHandler.GStr_Domain, GObj_DataHandler.GStr_Host) & ")"
                Else
                    .Text = .Text & " (" & IIf(Len(GObj_DataHandler.GStr_Host) <> 0, GObj_DataHandler.GStr_Host, GObj_DataHandler.GStr_Domain) & ")"
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True and sets TaskBarHeight only when the call succeeds. On failure or error it
    ''' returns False and leaves TaskBarHeight unchanged.
    ''' </summary>
    ''' <summary>shell32's SHAppBarMessage (as 002's mGlob declares it for its own use).</summary>
    Private Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Integer, ByRef pData As NTFSAuditorCommon.mGlob.APPBARDATA) As Integer

    Public Function GetTaskBarHeight(ByRef TaskBarHeight As Integer) As Boolean
        On Error GoTo ErrExit
        Dim taskbarData As AppBarData
        ' SHAppBarMessage needs cbSize set to the structure's size before the call.
        taskbarData.cbSize = Len(taskbarData)
        ' ABM_GETTASKBARPOS fills taskbarData.rc with the taskbar bounds.
        If SHAppBarMessage(ABM_GETTASKBARPOS, taskbarData) = 1 Then
            GetTaskBarHeight = True
            ' The height is the vertical span of the taskbar rectangle. For example, Top 1040 and
            ' Bottom 1080 give 40.
            TaskBarHeight = taskbarData.rc.Bottom - taskbarData.rc.Top
            Exit Function
        End If
ErrExit:
    End Function
    ''' <summary>
    ''' The result comes from the ShowTips column of the first row of tblTipSetting in the Filter
    ''' database. "Y" gives True, and any other value, a failed open or an error gives False.
    ''' </summary>
    Public Function GetTipSetting() As Boolean
        On Error GoTo ErrHandler
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")
            If OpenConnection(objConn, GObj_DataHandler.DbName("Filter")) Then
                If OpenRecordSet(objRs, "Select * from [tblTipSetting]", objConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic) = True Then
                    ' Only the current row is read. Reading a field of an empty recordset raises
                    ' an ADO error, which goes through ErrHandler and returns False.
                    GetTipSetting = IIf(objRs("ShowTips").Value = "Y", True, False)
                    CloseRecordset(objRs, True)
                End If
                CloseConnection(objConn)
            End If
        Else
            If OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName("Filter")) Then
                ' On the non-MDB backend, the table name gets the Filter resource prefix inside
                ' brackets.
                If mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & GObj_DataHandler.GetTableResName("Filter") & "tblTipSetting]") = True Then
                    GetTipSetting = IIf(objRs("ShowTips").Value = "Y", True, False)
                    CloseRecordsetEx(objRs)
                End If
                CloseDBConnectionEx(objConn)
            End If
        End If
' CleanUp is reached both by falling through and by Resume from ErrHandler. This means objects
' opened before a failure are still passed to the close helpers that match the backend.
CleanUp:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRs, True)
        Else
            CloseRecordsetEx(objRs)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objConn)
        Else
            CloseDBConnectionEx(objConn)
        End If
        Exit Function
ErrHandler:
        ' An error therefore reads the same as "tips off". Unlike the other database methods here,
        ' no log entry is written.
        GetTipSetting = False
        Resume CleanUp
    End Function
    ''' <summary>
    ''' The UPDATE has no WHERE clause, so every row of tblTipSetting gets 'Y' or 'N'. Nothing is
    ''' written when the connection fails to open.
    ''' </summary>
    Public Sub SetTipSetting(ByRef blnTipSetting As Boolean)
        On Error GoTo ErrHandler
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.Recordset")
            If OpenConnection(objConn, GObj_DataHandler.DbName("Filter")) Then
                ' The statement returns no rows (adExecuteNoRecords).
                objConn.Execute("Update [tblTipSetting] set ShowTips = '" & IIf(blnTipSetting, "Y", "N") & "'", , adExecuteNoRecords)
                CloseConnection(objConn)
            End If
        Else
            If OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName("Filter")) Then
                ' This is the same update against the prefixed table on the non-MDB backend.
                objConn.Execute("Update [" & GObj_DataHandler.GetTableResName("Filter") & "tblTipSetting] set ShowTips = '" & IIf(blnTipSetting, "Y", "N") & "'", , adExecuteNoRecords)
                CloseDBConnectionEx(objConn)
            End If
        End If
CleanUp:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRs, True)
        Else
            CloseRecordsetEx(objRs)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objConn)
        Else
            CloseDBConnectionEx(objConn)
        End If
        Exit Sub
ErrHandler:
        ' Failures are only logged. The caller gets no indication that the setting was not saved.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetTipSetting")
        Resume CleanUp
    End Sub
    ''' <summary>
    ''' This replaces the stored scan option for a domain, optionally narrowed to a report and task
    ''' name. blnFromSchedule switches the target from the Schedule database to TempScheduleInfo.
    ''' </summary>
    Public Sub SetDomainScanOption(ByRef strDomainName As String, ByRef iScanOption As Short, Optional ByVal strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False)
        On Error GoTo ErrHandler
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnIsConnected As Boolean
        Dim blnIsRecordOpen As Boolean
        Dim strDBName As String
        Dim strDeleteSQL As String
        Dim strResName As String
        Dim strTableName As String
        strResName = String.Empty

        ' MDB uses the bare table name. The other backend wraps the resource-prefixed name in
        ' brackets, so the SQL below works for both.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            If blnFromSchedule Then
                strTableName = "tblDomainScanOption"
                strDBName = GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strTableName = "tblDomainScanOption"
                strDBName = GObj_DataHandler.DbName("Schedule")
            End If

        Else

            If blnFromSchedule Then
                strResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                strTableName = "[" & strResName & "tblDomainScanOption" & "]"
                strDBName = GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strResName = GObj_DataHandler.GetTableResName("Schedule")
                strTableName = "[" & strResName & "tblDomainScanOption" & "]"
                strDBName = GObj_DataHandler.SingleSQLDbName("Schedule")
            End If

        End If

        'Kill earlier entries
        strDeleteSQL = "Delete from " & strTableName & " where [Domain Name] = " & Quotes(strDomainName)

        ' Blank filters widen the delete. With domain "CORP", report "" and task "Nightly", only
        ' "[Domain Name] = Quotes(CORP) And [TaskName] = Quotes(Nightly)" is applied, so rows for
        ' every report of that task are removed.
        If Not ISEmpty(strReport) Then
            strDeleteSQL = strDeleteSQL & " And [Report Name] = " & Quotes(strReport)
        End If

        If Not ISEmpty(strTaskName) Then
            strDeleteSQL = strDeleteSQL & " And [TaskName] = " & Quotes(strTaskName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            blnIsConnected = OpenConnection(objConn, strDBName)
            If blnIsConnected Then
                objRs = CreateObject("ADODB.Recordset")
                ' "where 1=2" opens an empty recordset that carries the table's columns. It is
                ' used only for AddNew.
                blnIsRecordOpen = OpenRecordSet(objRs, "Select * from " & strTableName & " where 1=2", objConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
            End If
        Else
            blnIsConnected = OpenDBConnectionEx(objConn, strDBName)
            If blnIsConnected Then
                blnIsRecordOpen = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from " & strTableName & " where 1=2")
            End If
        End If

        If blnIsConnected Then
            ' The delete runs before the insert so that each key combination ends with one row.
            ' The delete still runs when the recordset failed to open, and in that case no
            ' replacement row is added.
            objConn.Execute(strDeleteSQL, , adExecuteNoRecords)
            If blnIsRecordOpen Then
                objRs.AddNew()
                objRs("Domain Name") = strDomainName
                objRs("Scan Option") = iScanOption
                ' A blank report or task name leaves that column unset in the new row rather than
                ' storing an empty string.
                If Not ISEmpty(strReport) Then
                    objRs("Report Name") = strReport
                End If
                If Not ISEmpty(strTaskName) Then
                    objRs("TaskName") = strTaskName
                End If

                objRs.Update()

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRs, True)
                Else
                    CloseRecordsetEx(objRs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConn)
            Else
                CloseDBConnectionEx(objConn)
            End If
        End If

CleanUp:
        CloseRecordset(objRs, True)
        CloseConnection(objConn)

        Exit Sub
' Errors from any step, including the delete or Update, are logged and then passed to CleanUp.
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetDomainScanOption")
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' Returns the Scan Option of the first row that matches the domain and the optional task and
    ''' report. It returns 0 when nothing matches, when the connection or recordset fails, or on an
    ''' error.
    ''' </summary>
    Public Function GetDomainScanOption(ByRef strDomainName As String, Optional ByRef strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False) As Short
        On Error GoTo ErrHandler
        Dim objConn As Object
        Dim objRs As Object = Nothing
        Dim blnIsConnected As Boolean
        Dim blnIsRecordOpen As Boolean
        Dim strDBName As String
        Dim strClause As String
        Dim iScanOption As Short
        Dim strResName As String
        Dim strTableName As String
        strResName = String.Empty

        objConn = Nothing
        blnIsConnected = False
        blnIsRecordOpen = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            If blnFromSchedule Then
                strTableName = "tblDomainScanOption"
                strDBName = GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strTableName = "tblDomainScanOption"
                strDBName = GObj_DataHandler.DbName("Schedule")
            End If

        Else

            If blnFromSchedule Then
                strResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                strTableName = "[" & strResName & "tblDomainScanOption" & "]"
                strDBName = GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strResName = GObj_DataHandler.GetTableResName("Schedule")
                strTableName = "[" & strResName & "tblDomainScanOption" & "]"
                strDBName = GObj_DataHandler.SingleSQLDbName("Schedule")
            End If


        End If

        ' The filters are built in a different order than in SetDomainScanOption, but they test
        ' the same columns. Blank task or report values are not filtered.
        strClause = " where [Domain Name] = " & Quotes(strDomainName)

        If Not ISEmpty(strTaskName) Then
            strClause = strClause & " And [TaskName] = " & Quotes(strTaskName)
        End If

        ' With no report given, any row for the domain (and task) can match, and only the first
        ' one returned is read.
        If Not ISEmpty(strReport) Then
            strClause = strClause & " And [Report Name] = " & Quotes(strReport)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            blnIsConnected = OpenConnection(objConn, strDBName)
            If blnIsConnected Then
                objRs = CreateObject("ADODB.Recordset")
                ' A forward-only, read-only cursor is enough because a single field of one row is
                ' read.
                blnIsRecordOpen = OpenRecordSet(objRs, "Select * from " & strTableName & strClause, objConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            End If
        Else
            blnIsConnected = OpenDBConnectionEx(objConn, strDBName)
            If blnIsConnected Then
                blnIsRecordOpen = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from " & strTableName & strClause)
            End If
        End If

        ' 0 is the fallback value when no row is found.
        iScanOption = 0
        If blnIsConnected Then
            If blnIsRecordOpen Then
                If Not objRs.EOF Then
                    iScanOption = objRs("Scan Option").Value
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRs, True)
                Else
                    CloseRecordsetEx(objRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConn)
            Else
                CloseDBConnectionEx(objConn)
            End If
        End If
CleanUp:
        ' The result is assigned inside CleanUp so that both the normal and error paths return
        ' iScanOption. After an error it is 0 unless the read had already finished.
        GetDomainScanOption = iScanOption
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRs, True)
        Else
            CloseRecordsetEx(objRs)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objConn)
        Else
            CloseDBConnectionEx(objConn)
        End If
        Exit Function
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainScanOption")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Counts checked nodes among the direct children only. The FirstNode/NextNode walk does not
    ''' descend into grandchildren, and a node without children gives 0.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As TreeNode) As Short
        Dim ctr As Short
        Dim AChildNode As TreeNode

        ' ANode must not be Nothing, because FirstNode is read without a check.
        AChildNode = ANode.FirstNode
        Do While Not AChildNode Is Nothing
            If AChildNode.Checked = True Then
                ctr = ctr + 1
            End If
            AChildNode = AChildNode.NextNode
        Loop

        GetChildSelCount = ctr
    End Function

    ''' <summary>
    ''' Sets every direct child's Checked to the truth value of blnCheck and returns how many
    ''' children actually changed. For example, with three children of which one is checked and
    ''' blnCheck True, the result is 2.
    ''' </summary>
    Public Function SetChildNodesCheckBox(ByRef ANode As TreeNode, ByRef blnCheck As Object) As Short
        Dim ctr As Short
        Dim AChildNode As TreeNode

        AChildNode = ANode.FirstNode
        Do While Not AChildNode Is Nothing
            ' The comparison happens before the assignment so that the count reflects changes
            ' rather than the number of children. blnCheck is coerced to Boolean through IIf under
            ' Option Strict Off.
            If AChildNode.Checked <> IIf(blnCheck, True, False) Then
                ctr = ctr + 1
            End If

            AChildNode.Checked = IIf(blnCheck, True, False)
            AChildNode = AChildNode.NextNode

        Loop

        SetChildNodesCheckBox = ctr

    End Function
End Module
End Namespace
