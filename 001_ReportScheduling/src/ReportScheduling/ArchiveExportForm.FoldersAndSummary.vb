' Lists the shared folders for a report's hosts, lets the user change each folder's subfolder
' settings, and saves the checked folders back to the back-end store. It also builds the report
' summary grid, fills the domain reports tree and starts a UNC path import from a text file. Host
' rows for a report are read from tblHostsListForObjectEnum: BuildHostList turns them into the
' ServerName filter that LoadSharedFolders uses on tblShares. LoadHostsForReport turns the same
' rows into a credentials list for folder enumeration. Folder settings live in two places that
' must agree: the folders list view and a Collection of SharedFolderInfo keyed by lowercased path,
' which UpdateFolderRow updates together and SaveSharedFolders reads from.
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the settings for the first selected folder from the row's text. Column 1 must hold
    ''' text that CBool accepts, such as the "True" that UpdateFolderRow writes. The shared cache
    ''' and the list view go to the options dialog so it can update both.
    ''' </summary>
    Private Sub EditSelectedFolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditFolderSettings.Click

        Dim objSharedFolderInfo As SharedFolderInfo

        ' Does nothing when no row is selected.
        If lvwFolders.SelectedItems.Count > 0 Then
            objSharedFolderInfo = New SharedFolderInfo

            objSharedFolderInfo.SharedFolderName = lvwFolders.SelectedItems(0).Text
            objSharedFolderInfo.IncludeSubFolders = CBool(lvwFolders.SelectedItems(0).SubItems(1).Text)
            ' Both labels mean level 0, and "Not Applicable" rows also carry IncludeSubFolders =
            ' False from column 1.
            If lvwFolders.SelectedItems(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems(0).SubItems(2).Text = "Not Applicable" Then
                objSharedFolderInfo.SubFolderLevel = 0
            ElseIf Not IsNothing(Trim(lvwFolders.SelectedItems(0).SubItems(2).Text)) Then
                ' Any other text must be a number: "3" becomes level 3.
                objSharedFolderInfo.SubFolderLevel = CShort(lvwFolders.SelectedItems(0).SubItems(2).Text)
            End If
            objSharedFolderInfo.SharedFoldersListCollection = _folderCache
            objSharedFolderInfo.SourceSharedFoldersListview = lvwFolders
            ' The settings must be set before ShowDialog, because the dialog reads them while it
            ' is open.
            My.Forms.FolderOptionsForm.gSharedFolderInfo = objSharedFolderInfo
            My.Forms.FolderOptionsForm.ShowDialog()
            ' Clears the My.Forms default instance, so the next edit gets a new dialog with no
            ' leftover settings.
            My.Forms.FolderOptionsForm = Nothing
            objSharedFolderInfo = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Writes one folder's settings to its row and to its cached SharedFolderInfo. For example,
    ''' IncludeSubFolders True with level 2 sets column 1 to "True", column 2 to "2" and the cached
    ''' level to 2. Level 0 shows "All". False shows "Not Applicable" and leaves the cached level as
    ''' it was. A negative level with True changes neither column 2 nor the cached level.
    ''' </summary>
    Private Sub UpdateFolderRow(ByRef lstItem As ListViewItem, ByRef FolderName As String, ByRef IncludeSubFolders As Boolean, ByRef SubFolderLevel As Short, ByRef SharedFolderInfoCollection As Collection)

        Dim SharedFolderInfo As SharedFolderInfo

        If Not lstItem Is Nothing Then
            ' Looks up the cache by the lowercased path, the same key form that SaveSharedFolders
            ' uses.
            SharedFolderInfo = CType(SharedFolderInfoCollection(LCase(FolderName)), SharedFolderInfo)
            ' A missing column is inserted rather than assigned, so the value lands at index 1
            ' even on a row that only has its text.
            If lstItem.SubItems.Count > 1 Then
                lstItem.SubItems(1).Text = CStr(IncludeSubFolders)
            Else
                lstItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(IncludeSubFolders)))
            End If

            If IncludeSubFolders Then
                If SubFolderLevel > 0 Then
                    ' The same rule applies to column 2: replace the column when it exists, and
                    ' insert it otherwise.
                    If lstItem.SubItems.Count > 2 Then
                        lstItem.SubItems(2).Text = CStr(SubFolderLevel)
                    Else
                        lstItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(SubFolderLevel)))
                    End If

                    SharedFolderInfo.SubFolderLevel = SubFolderLevel
                ElseIf SubFolderLevel = 0 Then
                    If lstItem.SubItems.Count > 2 Then
                        lstItem.SubItems(2).Text = "All"
                    Else
                        lstItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If

                    SharedFolderInfo.SubFolderLevel = 0
                End If

            ElseIf Not IncludeSubFolders Then
                If lstItem.SubItems.Count > 2 Then
                    lstItem.SubItems(2).Text = "Not Applicable"
                Else
                    lstItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                End If
            End If

            SharedFolderInfo.IncludeSubFolders = IncludeSubFolders
        End If
    End Sub

    ''' <summary>
    ''' Reads the report's share-enumeration host rows and builds a domain/credentials entry for
    ''' each host. It then asks a new Enumerator to collect folders for that list. The handler
    ''' state, the Enumerator and the table check are set up only when at least one host row exists.
    ''' The collection step runs after the connection is closed.
    ''' </summary>
    Private Sub LoadHostsForReport(ByRef ReportName As String)

        Dim RSfoundERROR As Boolean = True ' stays True, so no folders are collected, when the store or its host list does not open
        Dim icount As Short
        Dim objADOConnection1 As Object
        Dim objFolderPaths As Object = Nothing
        Dim objADORecordSet1 As Object
        Dim htHostsList As System.Collections.Generic.List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        Dim strFolder As String
        Dim hostsArray() As String = Nothing
        Dim strHostName As String

        objADOConnection1 = Nothing
        objADORecordSet1 = Nothing
        htHostsList = New System.Collections.Generic.List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)

        objADOConnection1 = CreateObject("ADODB.Connection")
        If OpenBackEndStore(objADOConnection1, "TempScheduleInfo") = True Then
            objADORecordSet1 = CreateObject("ADODB.Recordset")
            ' A client-side cursor gives an accurate RecordCount, which sizes hostsArray below.
            objADORecordSet1.CursorLocation = NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient
            If NTFSAuditorCommon.mGlob.OpenRecordSet(objADORecordSet1, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(ReportName) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes("Reports-Enumeration-Shares"), objADOConnection1, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                ' EOF on the first read means the report has no host rows, so the flag stays True
                ' and no enumeration happens.
                RSfoundERROR = objADORecordSet1.EOF

                If RSfoundERROR = False Then
                    ' The shared data handler gets its resource and tab before the Enumerator
                    ' receives it.
                    StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

                    objFolderPaths = New NTFSAuditorManager.Enumerator

                    objFolderPaths.GObj_DataHandler = StartupHelpers.GObj_DataHandler

                    ' The table check depends on the back-end value: MDB and SQL each run their
                    ' own check, and any other value runs neither.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If

                    ' Sized to the record count. icount starts at -1, so the first host goes to
                    ' index 0.
                    ReDim hostsArray(objADORecordSet1.recordcount - 1)
                End If

                icount = -1
                Do While Not objADORecordSet1.EOF
                    strHostName = String.Empty
                    ' A stored name such as "CORP\SRV01" gives strFolder "SRV01" after the split
                    ' below, while strHostName keeps "CORP\SRV01" for the domain part.
                    strFolder = objADORecordSet1("Host Name").Value
                    strHostName = strFolder

                    If InStr(strFolder, "\") <> 0 Then
                        strFolder = Mid(strFolder, InStr(strFolder, "\") + 1)
                    End If
                    icount = icount + 1

                    hostsArray(icount) = strFolder
                    ' The host's domain (before the backslash) and credentials, as PowerExportForm hands them on.
                    htHostsList.Add(DatabaseHelper.GetComputerDomainNameUserNamePasswordList(strFolder, Me.Handle.ToInt32, If(InStr(strHostName, "\") <> 0, Mid(strHostName, 1, InStr(strHostName, "\") - 1), String.Empty)))
                    objADORecordSet1.MoveNext()
                Loop
                NTFSAuditorCommon.mGlob.CloseRecordset(objADORecordSet1, True)
            End If

            NTFSAuditorCommon.mGlob.CloseConnection(objADOConnection1)
        End If

        ' Runs only when the host query returned rows; otherwise objFolderPaths was never created.
        If Not RSfoundERROR Then
            objFolderPaths.CollectFolderWithDictionary(htHostsList, False)
        End If

        objFolderPaths = Nothing
        hostsArray = Nothing
    End Sub

    ''' <summary>
    ''' Fills lvwFolders with the tblShares rows whose ServerName is in the report's host list. Each
    ''' share is added through AddFolderItem with its lowercased path and its domain. Because of On
    ''' Error Resume Next, a failing statement is skipped and the method goes on to the next one.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef lvwSharedFolders As ListView, ByRef strReportName As String, ByRef strConnStr As String, ByRef SharedFolderColl As Collection)

        On Error Resume Next

        Dim objADOCon As Object = Nothing
        Dim objADORs As Object = Nothing
        Dim SelectedserversList As String

        SelectedserversList = BuildHostList(strReportName)
        ' An empty host list cannot form an IN clause, so the query is skipped and the list stays
        ' as it was.
        If Not DatabaseHelper.ISEmpty(SelectedserversList) Then
            objADOCon = CreateObject("ADODB.Connection")
            If OpenBackEndDb(objADOCon, strConnStr) = True Then
                objADORs = CreateObject("ADODB.Recordset")
                ' The IN list comes from BuildHostList. Two hosts give a parenthesized,
                ' comma-separated pair of quoted names, such as \\SRV01 and \\SRV02.
                If NTFSAuditorCommon.mGlob.OpenRecordSet(objADORs, "Select * from [" & BackEndTablePrefix("Enumerator") & "tblShares] where [ServerName] in " & SelectedserversList, objADOCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                    Do While Not objADORs.EOF
                        AddFolderItem(lvwFolders, LCase(objADORs("Share Path").Value), SharedFolderColl, objADORs("DomainName").Value)
                        objADORs.MoveNext()
                    Loop
                    NTFSAuditorCommon.mGlob.CloseRecordset(objADORs, True)
                End If

                NTFSAuditorCommon.mGlob.CloseConnection(objADOCon)
            End If
        End If

        ' Selecting the first row gives EditSelectedFolder a target without a click.
        If lvwFolders.Items.Count > 0 Then
            lvwFolders.Items(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Returns a parenthesized, comma-separated list of quoted "\\host" names for every host row of
    ''' the report, with no filter on object type. It returns an empty string when the store does
    ''' not open or no rows exist.
    ''' </summary>
    Private Function BuildHostList(ByRef ReportName As String) As String

        Dim objADOCon1 As Object
        Dim ObjADORs1 As Object
        Dim strHostname As String

        BuildHostList = ""
        objADOCon1 = Nothing
        ObjADORs1 = Nothing

        objADOCon1 = CreateObject("ADODB.Connection")
        If OpenBackEndStore(objADOCon1, "TempScheduleInfo") = True Then
            ObjADORs1 = CreateObject("ADODB.Recordset")
            If NTFSAuditorCommon.mGlob.OpenRecordSet(ObjADORs1, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(ReportName), objADOCon1, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                Do While Not ObjADORs1.EOF

                    strHostname = ObjADORs1("Host Name").Value

                    ' Drops any domain prefix and adds "\\", so "CORP\SRV01" becomes "\\SRV01",
                    ' the form that the tblShares ServerName filter compares against.
                    If InStr(strHostname, "\") <> 0 Then
                        strHostname = Mid(strHostname, InStr(strHostname, "\") + 1)
                    End If

                    BuildHostList = BuildHostList & NTFSAuditorCommon.mGlob.Quotes("\\" & strHostname) & ","
                    ObjADORs1.MoveNext()
                Loop
                NTFSAuditorCommon.mGlob.CloseRecordset(ObjADORs1, True)
            End If
            NTFSAuditorCommon.mGlob.CloseConnection(objADOCon1)
        End If

        ' Removes the trailing comma and wraps the list, so "a,b," becomes "(a,b)". An empty
        ' result stays empty, so the caller's empty check skips the query.
        If Len(BuildHostList) <> 0 Then
            BuildHostList = "(" & Strings.Left(BuildHostList, Len(BuildHostList) - 1) & ")"
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the summary headers from nothing. Cell-action mode adds a User/Group Accounts
    ''' column, giving 7 columns, and compact mode gives 6. If neither flag is set, the grid is left
    ''' with no columns.
    ''' </summary>
    Private Sub ConfigureSummaryColumns()

        With Me.grdSummary
            .ColumnCount = 0
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            If _cellActionsEnabled = True Then
                .ColumnCount = 7
                .Columns(0).HeaderText = "Report Name"
                .Columns(1).HeaderText = "User/Group" & vbCrLf & "Accounts"
                .Columns(2).HeaderText = "Shared Folders"
                .Columns(3).HeaderText = "Export As"
                .Columns(4).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
                .Columns(5).HeaderText = "Printer"
                .Columns(6).HeaderText = "E-mail"
            ElseIf _compactReportMode = True Then
                .ColumnCount = 6
                .Columns(0).HeaderText = "Report Name"
                .Columns(1).HeaderText = "Shared Folders"
                .Columns(2).HeaderText = "Export As"
                .Columns(3).HeaderText = "Export Folder" & vbCrLf & "(Export Path\Task Name)"
                .Columns(4).HeaderText = "Printer"
                .Columns(5).HeaderText = "E-mail"
            End If
        End With

    End Sub

    ''' <summary>
    ''' Adds one summary row for a report node, after rebuilding the column layout. iAdder shifts
    ''' the export, printer and e-mail cells by one when the accounts column exists. With cell
    ''' actions, Export As is at 3, Export Folder at 4 and Printer at 5. In compact mode they are at
    ''' 2, 3 and 4.
    ''' </summary>
    Private Sub AddSummaryRow(ByRef grdReportSummary As DataGridView, ByRef TreeNode As TreeNode)

        Dim iAdder As Short
        Dim lCellHeight As Single
        Dim strExportFullPath As String

        ConfigureSummaryColumns()

        ' Joins the path and task name with exactly one backslash. "C:\Exports" and "C:\Exports\"
        ' both give "C:\Exports\Nightly" for the task "Nightly".
        If Strings.Right(_exportOptions.ExportPath, 1) <> "\" Then
            strExportFullPath = _exportOptions.ExportPath & "\" & Trim(Me.TxtTaskName.Text)
        Else
            strExportFullPath = _exportOptions.ExportPath & Trim(Me.TxtTaskName.Text)
        End If

        lCellHeight = 0

        grdReportSummary.RowCount = grdReportSummary.RowCount + 1
        Me.lblCaption.Height = 15
        Me.lblCaption.Width = grdReportSummary.Columns(0).Width
        Me.lblCaption.Text = TreeNode.Text
        grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(0).Value = TreeNode.Text

        ' Column 1 is always a link-styled "Click here to view" cell. It holds accounts in the
        ' 7-column layout and shared folders in the 6-column one.
        grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(1).Value = "Click here to view"
        grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(1).Style.ForeColor = Color.Blue
        grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(1).Style.Font = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Underline)

        If _cellActionsEnabled = True Then
            grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(2).Value = "Click here to view"
            grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(2).Style.ForeColor = Color.Blue
            grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(2).Style.Font = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Underline)
            iAdder = 1
        ElseIf _compactReportMode = True Then
            iAdder = 0
        End If

        If _exportOptions.ExportReport = True Then
            Me.lblCaption.Height = 15
            Me.lblCaption.Width = grdReportSummary.Columns(3 + iAdder).Width
            Me.lblCaption.Text = strExportFullPath
            grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(2 + iAdder).Value = _exportOptions.ExportFormat
            grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(3 + iAdder).Value = strExportFullPath
        End If

        If _exportOptions.PrintReport = True Then
            Me.lblCaption.Height = 15
            Me.lblCaption.Width = grdReportSummary.Columns(4 + iAdder).Width
            Me.lblCaption.Text = _exportOptions.PrinterName
            grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(4 + iAdder).Value = _exportOptions.PrinterName
        End If

        If _exportOptions.EmailReport = True Then
            Me.lblCaption.Height = 15
            Me.lblCaption.Width = grdReportSummary.Columns(4).Width

            ' E-mail is the last column, at index 6 or 5 depending on the layout.
            If _cellActionsEnabled = True Then
                grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(6).Value = _exportOptions.SentAddress
            Else
                grdReportSummary.Rows(grdReportSummary.RowCount - 1).Cells(5).Value = _exportOptions.SentAddress
            End If
        End If

        ' The row tag holds the node name with every "Report" removed, so "Report12" becomes "12".
        grdReportSummary.Rows(grdReportSummary.RowCount - 1).Tag = Replace(TreeNode.Name, "Report", "")

    End Sub

    ''' <summary>
    ''' Replaces the saved folders for a report with the checked rows of the list, one record per
    ''' checked folder. It returns early when the list is missing or empty, which leaves the
    ''' existing rows in place. Because of On Error Resume Next, a failing record is skipped and the
    ''' method moves on to the next one.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef lvwSharedFolders As ListView, ByRef strReportName As String, ByRef strTaskName As String, ByRef SharedFolderColl As Collection, ByRef ConnStr As String)

        On Error Resume Next

        Dim SharedFolderInfo As SharedFolderInfo
        Dim i As Short
        Dim Domainname As String = String.Empty
        Dim ObjADOCon As Object = Nothing
        Dim ObjADORs As Object = Nothing
        Dim strFolder As String
        Dim strHost As String
        Dim FolderLevel As Short
        Dim includeSubfolder As Boolean

        If lvwSharedFolders Is Nothing Then
            Exit Sub
        ElseIf lvwSharedFolders.Items.Count = 0 Then
            Exit Sub
        End If

        ObjADOCon = CreateObject("ADODB.Connection")

        ' Deletes the report's existing rows first, so saving twice does not duplicate them. MDB
        ' uses the unprefixed table name, and any other back end uses the prefixed name.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then NTFSAuditorCommon.mGlob.Zap("tblSharedFoldersList", ConnStr, "[ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName)) Else DatabaseHelper.ZapSQLTable("[" & BackEndTablePrefix("TempScheduleInfo") & "tblSharedFoldersList]", ConnStr, "[ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportName))

        If OpenBackEndDb(ObjADOCon, ConnStr) = True Then
            ObjADORs = CreateObject("ADODB.Recordset")
            ' "where 1=2" opens an empty recordset that still has the table's columns, ready for
            ' AddNew.
            If NTFSAuditorCommon.mGlob.OpenRecordSet(ObjADORs, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblSharedFoldersList] where 1=2", ObjADOCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) = True Then
                For i = 0 To lvwSharedFolders.Items.Count - 1
                    If lvwSharedFolders.Items.Item(i).Checked = True Then
                        strFolder = lvwSharedFolders.Items(i).Text
                        ' Takes the server from the UNC path. For "\\SRV01\Share", the next
                        ' backslash after position 3 is at 8, so Mid takes 5 characters and gives
                        ' "SRV01".
                        strHost = Mid(strFolder, 3, InStr(3, strFolder, "\", CompareMethod.Binary) - 3)
                        ' The row's ImageKey carries the share's domain name.
                        Domainname = lvwSharedFolders.Items(i).ImageKey
                        ' The subfolder settings come from the cache, not from the row text, so
                        ' they must have been kept in step by UpdateFolderRow.
                        SharedFolderInfo = CType(SharedFolderColl(LCase(strFolder)), SharedFolderInfo)
                        includeSubfolder = SharedFolderInfo.IncludeSubFolders
                        FolderLevel = SharedFolderInfo.SubFolderLevel

                        ObjADORs.AddNew()
                        ObjADORs("TaskName").Value = strTaskName
                        ObjADORs("ReportID").Value = strReportName
                        ObjADORs("ServerName").Value = strHost
                        ObjADORs("Folder Path").Value = strFolder
                        ObjADORs("Folder Level").Value = FolderLevel
                        ObjADORs("Include subFolders").Value = includeSubfolder
                        ObjADORs("DomainName").Value = Domainname
                        ObjADORs.Update()
                    End If
                Next

                NTFSAuditorCommon.mGlob.CloseRecordset(ObjADORs, True)
            End If
            NTFSAuditorCommon.mGlob.CloseConnection(ObjADOCon)
        End If
    End Sub

    ''' <summary>
    ''' Double-click reuses the edit button's handler, which still requires a selected row.
    ''' </summary>
    Private Sub OnEditFolderSettingsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwFolders.DoubleClick
        If lvwFolders.Items.Count > 0 Then
            EditSelectedFolder(cmdEditFolderSettings, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds tvwDomainReports from the checked report nodes under the "Domains" branch of
    ''' tvwReports. With a domain selected, it walks every child domain of that branch. Otherwise it
    ''' works only when the current category is "Domains", and then only on the branch node itself.
    ''' Finally it selects the first node and runs the click handler for it, as if the user had
    ''' clicked.
    ''' </summary>
    Private Sub PopulateDomainTree(ByRef IsDomainSelected As Boolean)

        Dim DomainNode As TreeNode = Nothing

        tvwDomainReports.Nodes.Clear()

        If IsDomainSelected Then
            DomainNode = tvwReports.Nodes("Domains").FirstNode
        ElseIf _currentReportCategory = "Domains" Then
            DomainNode = tvwReports.Nodes("Domains")
        End If

        If IsDomainSelected Then
            While Not DomainNode Is Nothing
                AddCheckedReportNodes(tvwDomainReports, DomainNode.FirstNode, IsDomainSelected)
                DomainNode = DomainNode.NextNode
            End While
        Else
            ' Stops at the first sibling with a different name. When DomainNode was never set, the
            ' loop body does not run and nothing is added.
            While Not DomainNode Is Nothing AndAlso DomainNode.Name = "Domains"
                AddCheckedReportNodes(tvwDomainReports, DomainNode.FirstNode, IsDomainSelected)
                DomainNode = DomainNode.NextNode
                If DomainNode Is Nothing Then Exit While
            End While
        End If
        DatabaseHelper.EnableTreeviewTooltips(Me.tvwDomainReports)

        If tvwDomainReports.Nodes.Count > 0 Then
            Me.tvwDomainReports.SelectedNode = tvwDomainReports.Nodes(0)
            OnDomainNodeClick(Me.tvwDomainReports, New TreeNodeMouseClickEventArgs(Me.tvwDomainReports.SelectedNode, MouseButtons.None, 0, 0, 0))
        End If

    End Sub

    ''' <summary>
    ''' Resets the main form's shared file dialog to .txt files and stores the chosen path for
    ''' Prepare. It then shows the processing dialog modally, with this form as its data collector.
    ''' Cancel leaves without importing, and errors are written to the log.
    ''' </summary>
    Private Sub ImportFolderPathsFromFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo ErrHandler

        My.Forms.MainForm.OpenFileDialog1.FileName = ""
        My.Forms.MainForm.OpenFileDialog1.Filter = "Text Documents (*.txt)|*.txt"

        If My.Forms.MainForm.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me._importFilePath = My.Forms.MainForm.OpenFileDialog1.FileName
        Else
            Exit Sub
        End If

        If Not IsNothing(_importFilePath) Then
            mobjProcessingDialog = New NTFSAuditorDomainScanner.ProcessingDialog
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = New NTFSAuditorDomainScanner.frmProgressDialog
            mobjProcessingDialog.ShowDialog()
        End If
        Exit Sub
ErrHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmArchiveExport", "cmdImportFolderUNCPathFromFile_Click")
    End Sub

    ''' <summary>
    ''' Uses the dialog and file path stored by the import click handler. It hides the cancel
    ''' button, imports the file, closes the dialog, refreshes the folder buttons and reports the
    ''' result. success starts as False, so the failure message appears when no dialog was set up.
    ''' </summary>
    Public Sub Prepare()

        Dim success As Boolean

        If Not mobjProcessingDialog Is Nothing Then

            mobjProcessingDialog.ShowCancelButton(False)

            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")

            success = ImportUNCFolderPathListFromFile(_importFilePath)
        End If
        mobjProcessingDialog.CloseDialog()

        UpdateFolderButtonStates()

        If success Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Auditor")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
        End If
    End Sub

End Class
End Namespace
