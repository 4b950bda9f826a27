Namespace ReportScheduling
''' <summary>
''' More of the standard report windows' plumbing, written from their callers: activation, closing,
''' F5 refresh, tab and toolbar images, the enterprise root node and the stored report status.
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>
    ''' The scan profile whose domains a domain tree shows; empty for all domains.
    ''' </summary>
    Public DomainProfileName As String = String.Empty

    ''' <summary>
    ''' A report window became active: the data handler and the status bar follow it.
    ''' </summary>
    Public Sub FormActivate(ByVal frm As Object, ByVal strResource As String)
        If frm Is Nothing Then Exit Sub
        SetDataHandler(frm, strResource)
        SetStatus()
    End Sub

    ''' <summary>
    ''' A report window closed (each Load counted it in GI_ActiveWindows); with none left the
    ''' status bar is cleared and the report actions disabled.
    ''' </summary>
    Public Sub FormUnLoad()
        If NTFSAuditorCommon.mGlob.GI_ActiveWindows > 0 Then NTFSAuditorCommon.mGlob.GI_ActiveWindows -= 1
        If NTFSAuditorCommon.mGlob.GI_ActiveWindows = 0 Then
            StartupHelpers.GObj_DataHandler.GFrm = Nothing
            MainForm.SetCancelled(False)
            MainForm.SetFiltered(False)
            MainForm.SetCustomized(False)
            MainForm.SetDataAvailable(False)
        End If
    End Sub

    ''' <summary>
    ''' F5 in the current report window: from the tree, the tree is filled again from the network
    ''' (TreeLastRefreshed moves on) and the selected node's report collected again; otherwise the
    ''' report of the selected node is collected again. Other keys do nothing.
    ''' </summary>
    Public Sub RefreshData(ByVal KeyCode As Integer, Optional ByVal SourceControl As NTFSAuditorCommon.mVariables.SourceControlEnum = NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlNothing)
        If KeyCode <> Keys.F5 Then Exit Sub
        Dim frm As Object = MainForm.ActiveMdiChild
        If frm Is Nothing Then Exit Sub
        Dim strDate As String = String.Empty
        Dim strStatus As String = String.Empty
        If SourceControl = NTFSAuditorCommon.mVariables.SourceControlEnum.SourceControlTreeView Then
            TreeLastRefreshed = Now
            FillTreeWithDomains(frm.tvwEnterprise, True, True, "computers", True)
        End If
        If frm.tvwEnterprise.SelectedNode IsNot Nothing Then
            NodeClicked(frm, True, strDate, strStatus, True)
            frm.ReportDate = strDate
            frm.ReportStatus = strStatus
        End If
    End Sub

    ''' <summary>
    ''' Tab images of a report window: each tab shows the image of the list whose key is its Tag
    ''' ("folders", "files", "diskshare").
    ''' </summary>
    Public Sub SetImages(ByVal frm As Object, ByVal objImages As ImageList)
        frm.tabMode.ImageList = objImages
        For Each objPage As TabPage In frm.tabMode.TabPages
            If CStr(objPage.Tag & "") <> "" Then objPage.ImageKey = CStr(objPage.Tag)
        Next
    End Sub

    ''' <summary>
    ''' Toolbar images of a report window by each button's Tag, as MainForm does for its own toolbar.
    ''' </summary>
    Public Sub SetToolBarButtonsImage(ByVal objToolbar As ToolStrip, ByVal objImages As ImageList)
        objToolbar.ImageList = objImages
        For Each objItem As ToolStripItem In objToolbar.Items
            If CStr(objItem.Tag & "") <> "" Then objItem.ImageKey = CStr(objItem.Tag)
        Next
    End Sub

    ''' <summary>
    ''' The report actions of a window's toolbar (all but refresh) are usable only when its grid
    ''' holds a report.
    ''' </summary>
    Public Sub DisableToolBarIcons(ByVal strResource As String, ByVal objToolbar As ToolStrip, ByVal blnEnable As Boolean)
        For Each objItem As ToolStripItem In objToolbar.Items
            If TypeOf objItem Is ToolStripSeparator Then Continue For
            If CStr(objItem.Tag & "") = "refresh" Then Continue For
            objItem.Enabled = blnEnable
        Next
        SetStatus()
    End Sub

    ''' <summary>
    ''' The top node of a host tree, "Enterprise - " and the resource shown; True when added.
    ''' </summary>
    Public Function AddRootTreeNode(ByRef objTreeview As TreeView, ByVal strInternalResourceName As String, ByRef RootNodeReference As TreeNode, Optional ByVal strNodeImage As String = "net") As Boolean
        RootNodeReference = Nothing
        If objTreeview Is Nothing OrElse Trim(strInternalResourceName & "") = "" Then Return False
        Dim strCaption As String = UCase(strInternalResourceName)
        Select Case UCase(strInternalResourceName)
            Case "SYSTEMINFOS" : strCaption = "SYSTEMINFO"
            Case "REGISTRYS" : strCaption = "REGISTRY"
            Case "USERS" : strCaption = "USERS AND GROUPS"
            Case "RESOURCES" : strCaption = "SHARES AND RESOURCES"
        End Select
        RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & strCaption, strNodeImage, strNodeImage)
        Return True
    End Function

    ''' <summary>
    ''' Reads ReportStatus and ReportDate of the first row strSQL returns from the store strDBName
    ''' (a file for the local back end, a database name for SQL Server).
    ''' </summary>
    Public Sub GetReportStatusWithTableName(ByVal strSQL As String, ByVal strDBName As String, ByRef ReportGenerated As String, ByRef ReportStatus As String)
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnOpen As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")
                If NTFSAuditorCommon.mGlob.OpenConnection(cn, strDBName) Then blnOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(rs, strSQL, cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, strDBName) Then
                blnOpen = NTFSAuditorCommon.mGlob.OpenRecordsetEx(cn, rs, strSQL)
            End If
            If blnOpen AndAlso Not rs.EOF Then
                ReportStatus = CStr(rs("ReportStatus").Value & "")
                ReportGenerated = CStr(rs("ReportDate").Value & "")
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "GetReportStatusWithTableName")
        Finally
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                If rs IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
                If cn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseConnection(cn)
            Else
                If rs IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordsetEx(rs)
                If cn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A status row without a collection date means nothing was collected yet: the scan dialog is
    ''' shown and the report collected.
    ''' </summary>
    Public Sub MakeForcedRefresh(ByRef ReportGenerated As String, ByRef ShowDialog As Boolean, ByRef ABForced As Boolean)
        If Trim(ReportGenerated & "") = "" Then
            ShowDialog = True
            ABForced = True
        End If
    End Sub

    ''' <summary>
    ''' Date and status of the stored report of the current tab ("Resource-Report") for the current
    ''' domain (Domains) or host (other resources), from the resource's tblStatus.
    ''' </summary>
    Public Sub GetReportCollectionDate(ByVal strTab As String, ByRef ReportGenerated As String, ByRef ReportStatus As String)
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim ocn As NTFSAuditorManager.DataHandler = StartupHelpers.GObj_DataHandler
        Dim strSrc As String = IIf(ocn.GStr_Resource = "Domains", ocn.GStr_Domain, "\\" & ocn.GStr_Host)
        Try
            Dim strTable As String = "tblStatus"
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, ocn.DbName(".")) Then Exit Sub
            Else
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, ocn.SingleSQLDbName(".")) Then Exit Sub
                strTable = "[" & ocn.GetTableResName(".") & "tblStatus]"
            End If
            Dim cmd As Object = CreateObject("ADODB.Command")
            cmd.ActiveConnection = cn
            cmd.CommandText = "Select ReportStatus, ReportDate from " & strTable & " Where Src=? And ReportName=?"
            cmd.Parameters.Append(cmd.CreateParameter("Src", 200, 1, 255, strSrc))
            cmd.Parameters.Append(cmd.CreateParameter("ReportName", 200, 1, 255, Mid(strTab, InStr(strTab, "-") + 1)))
            rs = cmd.Execute()
            If rs IsNot Nothing AndAlso Not rs.EOF Then
                ReportStatus = CStr(rs("ReportStatus").Value & "")
                ReportGenerated = CStr(rs("ReportDate").Value & "")
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "GetReportCollectionDate")
        Finally
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                If cn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseConnection(cn)
            ElseIf cn IsNot Nothing Then
                NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The SQL Server table prefix of a resource's tables, which the report collectors take as their
    ''' Gstr_TableTimeStamp.
    ''' </summary>
    Public Function SetTimeStamp(ByVal strResource As String) As String
        Return StartupHelpers.GObj_DataHandler.GetTableResName(strResource)
    End Function

    ''' <summary>
    ''' The main window's context menu for the place it opens on, as the report windows do with
    ''' their own menus: "Grid" shows the report actions (enabled when the active window's grid holds
    ''' columns or rows), "Main" only the others.
    ''' </summary>
    Public Sub SetMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
        On Error Resume Next
        Dim blnHasRows As Boolean = False
        Dim blnHasColumns As Boolean = False
        If MainForm.ActiveMdiChild IsNot Nothing Then
            blnHasRows = MainForm.ActiveMdiChild.Grd1.RowCount >= 1
            blnHasColumns = MainForm.ActiveMdiChild.Grd1.ColumnCount > 0
        End If
        With MainForm
            .MnuPopupRefresh.Visible = Not (AStr_Type = "Main")
            .MnuPopupRefresh.Enabled = blnHasColumns
            .MnuPopupSep1.Visible = Not (AStr_Type = "Main")
            .MnuPopupPreview.Visible = (AStr_Type = "Grid")
            .MnuPopupPreview.Enabled = blnHasRows
            .MnuPopupSep2.Visible = (AStr_Type = "Grid")
            .MnuPopupCustomize.Visible = (AStr_Type = "Grid")
            .MnuPopupCustomize.Enabled = blnHasColumns
            .MnuPopupFilter.Visible = (AStr_Type = "Grid")
            .MnuPopupFilter.Enabled = blnHasColumns
            .MnuPopupSep3.Visible = (AStr_Type = "Grid")
            .MnuPopupExport.Visible = (AStr_Type = "Grid")
            .MnuPopupExport.Enabled = blnHasRows
            .MnuPopupSep4.Visible = (AStr_Type = "Grid")
        End With
    End Sub

    ''' <summary>
    ''' View > Show Tree: shows or hides the tree side of a report window.
    ''' </summary>
    Public Sub SetTreeVisible(ByVal frm As Object, ByVal blnVisible As Boolean)
        On Error Resume Next
        frm.MainSplitter.Panel1Collapsed = Not blnVisible
    End Sub

    Private _activityWindow As Form

    ''' <summary>
    ''' A small window that says what is being done while a long step runs (a saved search being
    ''' generated); closeactivitywindow closes it.
    ''' </summary>
    Public Sub openactivitywindow(ByVal strCaller As String, ByVal strMessage As String)
        closeactivitywindow()
        _activityWindow = New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ControlBox = False, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen, .Size = New Size(320, 80), .Text = "NTFS Security Auditor", .TopMost = True}
        _activityWindow.Controls.Add(New Label With {.Text = strMessage, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
        _activityWindow.Show()
        _activityWindow.Refresh()
    End Sub

    Public Sub closeactivitywindow()
        If _activityWindow IsNot Nothing Then
            _activityWindow.Close()
            _activityWindow.Dispose()
            _activityWindow = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Tab name for display: "SystemInfos-X" = "System Info-X", "Registrys-X" = "Registry-X"
    ''' (the inverse of GetInternalTabNameFromDisplayTabName).
    ''' </summary>
    Public Function GetDisplayTabNameFromInternalTabName(ByVal strTabName As String) As String
        Dim pos As Integer = InStr(strTabName & "", "-")
        If pos = 0 Then Return strTabName
        Select Case Mid(strTabName, 1, pos - 1)
            Case "SystemInfos"
                Return "System Info" & Mid(strTabName, pos)
            Case "Registrys"
                Return "Registry" & Mid(strTabName, pos)
        End Select
        Return strTabName
    End Function

    ''' <summary>
    ''' Fills a report grid with the rows strQuery returns from the local store strDbFullPath. The
    ''' header is a tab-led list ("\tName\tType") of captions, one column per tab; without tabs
    ''' (empty, or "DataSource") the columns and captions are the query's fields. blnMergeCol2 moves
    ''' the captions one column left; blnClearGrid False appends to the rows already shown.
    ''' </summary>
    Public Sub FillDGrid(ByRef Grd As DataGridView, ByVal strQuery As String, ByRef strDbFullPath As String, Optional ByRef strGrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True)
        Dim cn As Object = CreateObject("ADODB.Connection")
        Dim rs As Object = CreateObject("ADODB.Recordset")
        Try
            If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, strDbFullPath) Then Exit Sub
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(rs, strQuery, cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then Exit Sub
            FillGridFromRecordset(Grd, rs, strGrdHeader, blnMergeCol2, blnClearGrid)
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "FillDGrid")
        Finally
            NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            NTFSAuditorCommon.mGlob.CloseConnection(cn)
        End Try
    End Sub

    ''' <summary>
    ''' FillDGrid for the SQL Server back end: strDbName is the database.
    ''' </summary>
    Public Sub FillDGridSQL(ByRef Grd As DataGridView, ByVal strQuery As String, ByRef strDbName As String, Optional ByRef strGrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True)
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Try
            If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, strDbName) Then Exit Sub
            If Not NTFSAuditorCommon.mGlob.OpenRecordsetEx(cn, rs, strQuery) Then Exit Sub
            FillGridFromRecordset(Grd, rs, strGrdHeader, blnMergeCol2, blnClearGrid)
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "FillDGridSQL")
        Finally
            If rs IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordsetEx(rs)
            If cn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
        End Try
    End Sub

    Private Sub FillGridFromRecordset(ByVal Grd As DataGridView, ByVal rs As Object, ByVal strGrdHeader As String, ByVal blnMergeCol2 As Boolean, ByVal blnClearGrid As Boolean)
        Dim colIndex As Integer
        With Grd
            If blnClearGrid Then
                .Rows.Clear()
                .ColumnCount = 0
                If InStr(strGrdHeader & "", vbTab) = 0 Then
                    .ColumnCount = rs.Fields.Count
                    For colIndex = 0 To .ColumnCount - 1
                        .Columns(colIndex).HeaderText = rs.Fields(colIndex).Name
                    Next
                Else
                    Dim headerParts() As String = strGrdHeader.Split(Chr(9))
                    .ColumnCount = headerParts.Length - 1
                    For colIndex = 1 To headerParts.Length - 1
                        If colIndex - IIf(blnMergeCol2, 1, 0) < .ColumnCount Then .Columns(colIndex - IIf(blnMergeCol2, 1, 0)).HeaderText = headerParts(colIndex)
                    Next
                End If
            End If
            If .ColumnCount = 0 Then Exit Sub
            Do While Not rs.EOF
                Dim values(.ColumnCount - 1) As Object
                For colIndex = 0 To Math.Min(.ColumnCount, rs.Fields.Count) - 1
                    values(colIndex) = NTFSAuditorCommon.mGlob.Nvl(rs(colIndex).Value, "")
                Next
                .Rows.Add(values)
                rs.MoveNext()
            Loop
        End With
    End Sub

    ''' <summary>
    ''' Copies a permission report's grid into ResultTable for the report viewer: one column per
    ''' grid column, named by its caption, and every row. False when the grid has no columns or a row
    ''' fails.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        Try
            If objGrid.ColumnCount = 0 Then Return False
            For Each objColumn As DataGridViewColumn In objGrid.Columns
                ResultTable.Columns.Add(objColumn.HeaderText)
            Next
            For intRow As Integer = 0 To objGrid.RowCount - 1
                Dim objRow As DataRow = ResultTable.NewRow()
                For intColumn As Integer = 0 To objGrid.ColumnCount - 1
                    objRow(intColumn) = objGrid.Rows(intRow).Cells(intColumn).Value
                Next
                ResultTable.Rows.Add(objRow)
            Next
            Return True
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "SavePermissionDataInTableForReportViwer")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Computers of a domain in a host tree, by the computer browser (ARKInfo.GetComputersInDomain
    ''' writes them into tblServers of ARKMain.lst, or MainDBtblServers on SQL Server): under
    ''' ANodeDomain, whose "Searching computers..." entry they replace, or at the top of the tree when
    ''' no domain node is given (the domain is then AStr_DomainName). On the computer picker
    ''' (frmChooseComputers) and the report hosts dialog (frmEnterprise, whose saved hosts 006 reads
    ''' as domain\computer) a node's key is "D" + domain + "\" + computer, as in Active Directory mode.
    ''' In Active Directory mode it hands on to FillTreeWithComputersEX.
    ''' </summary>
    Public Sub FillTreeWithComputers(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim strDomain As String = AStr_DomainName
        If ANodeDomain IsNot Nothing Then strDomain = ANodeDomain.Text
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim cnSQL As Object = Nothing
        Dim rsSQL As Object = Nothing
        Try
            If Trim(strDomain & "") = "" Then Exit Sub
            ' Active Directory mode: the directory's computers, as FillTreeWithComputersEX lists them.
            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                FillTreeWithComputersEX(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Exit Sub
            End If
            ' The built-in reports wizard reads domain > Domain Controllers / Servers/Workstations > computer
            ' (GetSelectedServersInTreeView), the tree GetComputersInDomain makes, as Active Directory mode does.
            If ATTreeView.FindForm IsNot Nothing AndAlso ATTreeView.FindForm.Name = "frmBRWizard" Then
                GetComputersInDomain(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Exit Sub
            End If
            Dim objARKInfo As Object = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath(NTFSAuditorCommon.mVariables.ERROR_LOG_FILE_NAME, True)
            Dim strTable As String = "tblServers"
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                objARKInfo.IsMDB = True
                RunDomainCommand(NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "Delete from tblServers Where [Domain Name] = ?", strDomain)
                objARKInfo.GetComputersInDomain(strDomain, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True))
                cn = CreateObject("ADODB.Connection")
                If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True)) Then Exit Sub
            Else
                strTable = "[MainDBtblServers]"
                objARKInfo.IsMDB = False
                If Not NTFSAuditorCommon.mGlob.GetSQLRecordSet(cnSQL, rsSQL, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then Exit Sub
                objARKInfo.rsSQLConnct = rsSQL
                objARKInfo.GetComputersInDomain(strDomain, NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True))
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, "NTFSSecurityAuditor-" & My.Computer.Name) Then Exit Sub
            End If
            Dim cmd As Object = CreateObject("ADODB.Command")
            cmd.ActiveConnection = cn
            cmd.CommandText = "Select Distinct [Host Name] from " & strTable & " Where [Domain Name] = ? Order By [Host Name]"
            cmd.Parameters.Append(cmd.CreateParameter("Domain", 200, 1, 255, strDomain))
            rs = cmd.Execute()
            Dim objNodes As TreeNodeCollection = ATTreeView.Nodes
            If ANodeDomain IsNot Nothing Then objNodes = ANodeDomain.Nodes
            If objNodes.ContainsKey("Searching computers...") Then objNodes.RemoveByKey("Searching computers...")
            Dim blnPicker As Boolean = (ATTreeView.FindForm IsNot Nothing AndAlso (ATTreeView.FindForm.Name = "frmChooseComputers" OrElse ATTreeView.FindForm.Name = "frmEnterprise"))
            Do While rs IsNot Nothing AndAlso Not rs.EOF
                Dim strHost As String = CStr(rs("Host Name").Value & "")
                Dim strKey As String = IIf(blnPicker, "D" & strDomain & "\" & strHost, strHost)
                If strHost <> "" AndAlso Not objNodes.ContainsKey(strKey) Then objNodes.Add(strKey, strHost, AStr_SelPict, AStr_SelPict)
                rs.MoveNext()
            Loop
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "FillTreeWithComputers")
        Finally
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                If cn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseConnection(cn)
            Else
                If rsSQL IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordsetEx(rsSQL)
                If cnSQL IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cnSQL)
                If cn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Local-store twin of SaveComputerListForScanProfileSQL: the scan profile's computers in one
    ''' domain replace the profile's rows of tblProfileComputerList in strDatabaseName (the Domains
    ''' store), which the domain collector reads for scan option 2.
    ''' </summary>
    Public Function SaveComputerListForScanProfile(ByVal strDatabaseName As String, ByVal strProfileName As String, ByVal strDomainName As String) As Boolean
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim arrComputerList As Object = Nothing
        Dim arrEntries As Object = Nothing
        Dim PropType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum
        If Trim(strProfileName & "") = "" Then Return False
        Try
            RunDomainCommand(strDatabaseName, "Delete from tblProfileComputerList Where [Profile Name] = ?", strProfileName)
            If Not GetScanProfileType(strProfileName, PropType) Then Return False
            If Not DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(strProfileName, strDomainName, arrComputerList, arrEntries, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) OrElse IsNothing(arrComputerList) Then Return False
            If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, strDatabaseName) Then Return False
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from tblProfileComputerList Where 1=2", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then Return False
            For Each strHost As Object In arrComputerList
                rs.AddNew()
                rs("Profile Name").Value = strProfileName
                rs("Profile Type").Value = PropType
                rs("Domain Name").Value = strDomainName
                rs("Host Name").Value = strHost
                rs.Update()
            Next
            Return True
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "SaveComputerListForScanProfile")
            Return False
        Finally
            If rs IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            If cn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseConnection(cn)
        End Try
    End Function

    ''' <summary>
    ''' Runs a statement on a local store whose one "?" is a domain (or profile) name.
    ''' </summary>
    Private Sub RunDomainCommand(ByVal strDb As String, ByVal strSQL As String, ByVal strDomain As String)
        Dim cn As Object = CreateObject("ADODB.Connection")
        If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, strDb) Then Exit Sub
        Dim cmd As Object = CreateObject("ADODB.Command")
        cmd.ActiveConnection = cn
        cmd.CommandText = strSQL
        cmd.Parameters.Append(cmd.CreateParameter("Domain", 200, 1, 255, strDomain))
        cmd.Execute()
        NTFSAuditorCommon.mGlob.CloseConnection(cn)
    End Sub
End Module
End Namespace
