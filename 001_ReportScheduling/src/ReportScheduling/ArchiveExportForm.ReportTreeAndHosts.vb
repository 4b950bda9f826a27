' Loads a report task's saved settings from the "TempScheduleInfo" back-end store into the
' wizard's controls. It fills a shared-folder list view, a host name control, a report-category
' combo box and a report tree, and sets the step labels from _currentStep and the
' _cellActionsEnabled or _compactReportMode flag. Each database method creates an ADODB
' connection, opens it with OpenBackEndStore, reads a forward-only, read-only recordset row by
' row, then closes the recordset and the connection. The report tree relies on shared state:
' StartupHelpers.GObj_DataHandler.GStr_Tab is set before report titles are fetched, and
' _currentReportCategory or GetReportCategory supplies the category when the ID is not 2.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
	Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Merges the task's saved shared folders into both the list view and sCollection, keyed by
    ''' folder path, and checks each folder's row. A folder already in the collection is updated in
    ''' place; a new one gets a row and a SharedFolderInfo entry.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef iObjListView As ListView, ByRef sTaskId As String, ByRef sCollection As Collection)
        ' Errors are skipped rather than raised, and the collection lookup below depends on this:
        ' Item on a missing key raises an error, which is then read from Err.Number instead of
        ' stopping the method.
        On Error Resume Next

        'VARIABLES
        Dim bIncludeSubFolders As Boolean
        Dim bNoRecords As Boolean
        Dim sSharedFolderName As String
        Dim nSubFolderLevel As Short
        Dim Connection As Object = Nothing
        Dim Recordset As Object = Nothing
        Dim sQuery As String
        Dim oListItem As ListViewItem
        Dim oSharedFolder As NTFSAuditorCommon.SharedFolderInfo

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Suspends redrawing of the list view while rows are added; the LockWindowUpdate(0) call
        ' after the loop releases it, and that call is still reached after a failure because
        ' errors are skipped.
        DatabaseHelper.LockWindowUpdate(iObjListView.Handle.ToInt32())

        Connection = CreateObject("ADODB.Connection")

        ' Rows are matched on ReportID, which is compared with the task ID passed in.
        sQuery = "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblSharedFoldersList] where [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(sTaskId)

        If OpenBackEndStore(Connection, "TempScheduleInfo") = True Then
            Recordset = CreateObject("ADODB.Recordset")

            If NTFSAuditorCommon.mGlob.OpenRecordSet(Recordset, _
                            sQuery, _
                            Connection, _
                            NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, _
                            NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then

                bNoRecords = CBool(Recordset.EOF())

                While CBool(Recordset.EOF()) = False
                    sSharedFolderName = Recordset("Folder Path").Value
                    ' Clears any earlier error so that Err.Number after the lookup reflects only
                    ' this lookup.
                    Err.Clear()

                    'ITEM PRESENT IN COLLECTION?
                    oSharedFolder = sCollection.Item(LCase(sSharedFolderName))

                    ' Zero means the folder is already known. VB Collection string keys compare
                    ' without regard to case, so the lowercase lookup finds an entry that was
                    ' added under the path's original casing.
                    If Err.Number = 0 Then

                        oSharedFolder.IncludeSubFolders = Recordset("Include subFolders").Value
                        oSharedFolder.SubFolderLevel = Recordset("Folder Level").Value

                        ' For a known folder the row is refreshed by UpdateFolderRow rather than
                        ' by the column logic below. It is found in the list view by the lowercase
                        ' path, which is the key used when rows are added.
                        UpdateFolderRow(iObjListView.Items(LCase(sSharedFolderName)), sSharedFolderName, Recordset("Include subfolders").Value, Recordset("Folder Level").Value, sCollection)
                    Else
                        oSharedFolder = New NTFSAuditorCommon.SharedFolderInfo

                        'ADD ITEM TO LIST VIEW
                        oListItem = iObjListView.Items.Add(LCase(sSharedFolderName), sSharedFolderName, "")

                        bIncludeSubFolders = CBool(Recordset("Include subFolders").Value)

                        oSharedFolder.IncludeSubFolders = bIncludeSubFolders

                        'FOLDER LEVEL
                        nSubFolderLevel = CShort(Recordset("Folder Level").Value)

                        oSharedFolder.SharedFolderName = Recordset("Folder Path").Value

                        ' A newly added item normally holds only its own text as subitem 0, so the
                        ' Insert branch is the one usually taken.
                        If oListItem.SubItems.Count > 1 Then
                            oListItem.SubItems(1).Text = bIncludeSubFolders
                        Else
                            oListItem.SubItems.Insert(1, New Windows.Forms.ListViewItem.ListViewSubItem(Nothing, bIncludeSubFolders))
                        End If

                        ' Column 2 shows the depth. Include True with level 3 gives "3", Include
                        ' True with level 0 gives "All", and Include False gives "Not Applicable".
                        ' A negative level with Include True sets neither column 2 nor
                        ' SubFolderLevel.
                        If bIncludeSubFolders = True Then
                            If nSubFolderLevel > 0 Then
                                If oListItem.SubItems.Count > 2 Then
                                    oListItem.SubItems(2).Text = nSubFolderLevel
                                Else
                                    oListItem.SubItems.Insert(2, New Windows.Forms.ListViewItem.ListViewSubItem(Nothing, nSubFolderLevel))
                                End If

                                oSharedFolder.SubFolderLevel = nSubFolderLevel
                                'ALL LEVELS
                            ElseIf nSubFolderLevel = 0 Then
                                If oListItem.SubItems.Count > 2 Then
                                    oListItem.SubItems(2).Text = "All"
                                Else
                                    oListItem.SubItems.Insert(2, New Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If

                                oSharedFolder.SubFolderLevel = 0
                            End If
                        ElseIf oListItem.SubItems.Count > 2 Then
                            oListItem.SubItems(2).Text = "Not Applicable"
                        Else
                            oListItem.SubItems.Insert(2, New Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                        End If

                        ' The collection key is the path exactly as read from the record, not the
                        ' lowercase form used for list view keys.
                        sCollection.Add(oSharedFolder, oSharedFolder.SharedFolderName)
                    End If

                    ' Any error raised while building the row is discarded here so that it does
                    ' not carry over into the next record's lookup.
                    Err.Clear()

                    'CHECK THE ITEM
                    iObjListView.Items(LCase(sSharedFolderName)).Checked = True

                    Recordset.MoveNext()
                End While

                NTFSAuditorCommon.mGlob.CloseRecordset(Recordset, True)

            End If

            NTFSAuditorCommon.mGlob.CloseConnection(Connection)
        End If

        DatabaseHelper.LockWindowUpdate(0)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Fills the category combo box with a placeholder entry followed by one entry per category,
    ''' and selects an entry by position.
    ''' </summary>
    Private Sub LoadReportCategories(Optional ByVal nSelectCategoryID As Short = 0)
        Dim objReports As Object = New NTFSAuditorManager.Reports
        Dim nIndex As Short
        Dim nCategoryID As Short
        Dim sCategoryName As String
        Dim vCategories() As String

        objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        cboReportCategory.Items.Clear()
        ' The placeholder sits at index 0 with item data 0.
        cboReportCategory.Items.Add(New VB6.ListBoxItem("-- Select a report category --", 0))

        ' Each element has the form "Name;ID" and must contain ";". For example "Name;7" becomes
        ' the text "Name" with item data 7.
        vCategories = VB6.CopyArray(objReports.GetDisplayNameOfReportCategories())

        For nIndex = 0 To UBound(vCategories)

            sCategoryName = Mid(vCategories(nIndex), 1, InStr(vCategories(nIndex), ";") - 1)
            nCategoryID = Mid(vCategories(nIndex), InStr(vCategories(nIndex), ";") + 1)
            cboReportCategory.Items.Add(New VB6.ListBoxItem(sCategoryName, nCategoryID))

        Next

        If cboReportCategory.Items.Count > 0 Then
            ' The argument is used as a list index, not matched against item data, so the default
            ' 0 selects the placeholder. Count is at least 1 here because of the placeholder.
            cboReportCategory.SelectedIndex = nSelectCategoryID
        End If

        objReports = Nothing
        vCategories = Nothing

    End Sub

    ''' <summary>
    ''' Rebuilds the report tree for a category. With blnExpandNode, each category name becomes a
    ''' root node with its reports beneath it; without it, reports are added as a flat list at the
    ''' top level. Each report node's Tag holds the report's description.
    ''' </summary>
    Private Sub LoadReportTree(ByRef sCategoryID As Short, Optional ByVal blnExpandNode As Boolean = True, Optional ByVal sImageKey As String = "unchecked")
        Dim nIndex1 As Short
        Dim nIndex2 As Short
        Dim objReports As Object
        Dim vReportNames As String() = Nothing
        Dim vNames() As String = Nothing
        Dim objRootNode As System.Windows.Forms.TreeNode = Nothing
        Dim objTreeNode As System.Windows.Forms.TreeNode = Nothing
        Dim sReportName As String
        Dim sDisplayName As String

        tvwReports.Nodes().Clear()

        If blnExpandNode Then
            tvwReports.ShowRootLines = True
            tvwReports.ShowLines = True
            tvwReports.ShowPlusMinus = True
            tvwReports.Indent = 20
        End If

        objReports = New NTFSAuditorManager.Reports
        objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        ' Category ID 2 can cover several category names. Any other ID shows a single category,
        ' taken from _currentReportCategory when that is set and otherwise from GetReportCategory.
        If sCategoryID = 2 Then
            vNames = CType(objReports.GetReportCategoryNamesForID(sCategoryID), String())
        Else
            If Not DatabaseHelper.ISEmpty(_currentReportCategory) Then
                vNames = New String() {_currentReportCategory}
            Else
                vNames = New String() {GetReportCategory()}
            End If
        End If

        For nIndex1 = 0 To UBound(vNames)
            If blnExpandNode Then
                objRootNode = tvwReports.Nodes.Add(vNames(nIndex1), vNames(nIndex1), sImageKey, sImageKey)
            End If

            ' GetReportTitles is given no category argument, so the shared data handler's tab has
            ' to be set to "Reports-" plus the category name before each call.
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & vNames(nIndex1)

            ' Always the first category name, whatever the loop position.
            SelectedBuiltinReportName = vNames(0)

            vReportNames = VB6.CopyArray(objReports.GetReportTitles())

            For nIndex2 = 0 To UBound(vReportNames)
                ' Each title has the form "Display;Key". The part before the first ";" becomes the
                ' node text and the part after it becomes the node key passed to
                ' GetReportDescription.
                sDisplayName = Mid(vReportNames(nIndex2), 1, InStr(vReportNames(nIndex2), ";") - 1)
                sReportName = Mid(vReportNames(nIndex2), InStr(vReportNames(nIndex2), ";") + 1)

                If blnExpandNode Then
                    If sImageKey <> "unchecked" Then
                        objTreeNode = objRootNode.Nodes.Add(sReportName, sDisplayName, sImageKey, sImageKey)
                    Else
                        objTreeNode = objRootNode.Nodes.Add(sReportName, sDisplayName, sImageKey, sImageKey)
                    End If
                Else
                    objTreeNode = tvwReports.Nodes.Add(sReportName, sDisplayName, sImageKey, sImageKey)
                End If

                objTreeNode.Tag = objReports.GetReportDescription(sReportName)
            Next

            ' objRootNode is assigned only when blnExpandNode is set, so a flat tree is never
            ' expanded here.
            If Not (objRootNode Is Nothing) Then
                objRootNode.Expand()
            End If
        Next

        If tvwReports.Nodes.Count > 0 Then
            tvwReports.Nodes(0).EnsureVisible()
            tvwReports.Refresh()

            ' For category 2 the first node is selected, and the click handler is run directly
            ' with no mouse button so the rest of the form reacts as if the user had clicked it.
            If sCategoryID = 2 Then
                tvwReports.SelectedNode = tvwReports.Nodes(0)
                Call OnReportTreeNodeMouseClick(tvwReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwReports.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If

        objReports = Nothing
        vReportNames = Nothing
        vNames = Nothing
    End Sub

    'RETURNS SELECTED REPORT CATEGORY
    Private Function GetSelectedCategory() As ReportCategory
        Dim objCategory As ReportCategory
        Dim objSelectedCategory As ReportCategory

        If cboReportCategory.Items.Count > 0 Then
            If cboReportCategory.SelectedIndex >= 0 Then
                objSelectedCategory = CType(VB6.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex), ReportCategory)
            End If
        End If

        objCategory = objSelectedCategory

        Return objCategory
    End Function

    ''' <summary>
    ''' Sets the step title. Step 0 clears the action and description labels and shows the type
    ''' prompt. In cell-actions mode steps 2 to 7 run from server selection to summary; in compact
    ''' mode steps 2 to 5 run from shared folders to summary. With neither flag set, steps 2 and
    ''' later leave the previous text.
    ''' </summary>
    Private Sub UpdateActionLabel()

        If _currentStep = 0 Then
            lblAction.Text = Nothing
            lblDescription.Text = Nothing
            lblInfo.Text = ReportTypePrompt
        ElseIf _currentStep = 1 Then
            lblAction.Text = ReportSelectionTitle
        ElseIf _currentStep = 2 Then
            If _cellActionsEnabled Then
                lblAction.Text = ": Server Selection"
            ElseIf _compactReportMode Then
                lblAction.Text = ": Shared Folder Selection"
            End If
        ElseIf _currentStep = 3 Then
            If _cellActionsEnabled Then
                lblAction.Text = ": User/Group Selection"
            ElseIf _compactReportMode Then
                lblAction.Text = ": Delivery Options"
            End If
        ElseIf _currentStep = 4 Then
            If _cellActionsEnabled Then
                lblAction.Text = ": Shared Folder Selection"
            ElseIf _compactReportMode Then
                lblAction.Text = ": Schedule Settings"
            End If
        ElseIf _currentStep = 5 Then
            If _cellActionsEnabled Then
                lblAction.Text = ": Delivery Options"
            ElseIf _compactReportMode Then
                lblAction.Text = ": Summary"
            End If
        ElseIf _currentStep = 6 Then
            If _cellActionsEnabled Then
                lblAction.Text = ": Schedule Settings"
            End If
        ElseIf _currentStep = 7 Then
            If _cellActionsEnabled Then
                lblAction.Text = ": Summary"
            End If
        End If

        ' Moves the action label 10 twips past lblInfo's right edge. At 15 twips per pixel, Left
        ' 20 and Width 100 give 1800 + 10 = 1810 twips, which is 120.67 pixels and rounds to 121.
        lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10))

    End Sub

    ''' <summary>
    ''' Sets the step description, following the same step numbering as UpdateActionLabel.
    ''' Compact-mode text runs two steps ahead of cell-actions text, and step 1 shows different text
    ''' depending on whether the task is being created.
    ''' </summary>
    Private Sub UpdateDescriptionLabel2()

        If _currentStep = 1 Then
            If gTaskSettings.Mode = "Create" Then
                lblDescription.Text = "Select the desired report to proceed." & Space(1) & SingleReportMessage
            Else
                lblDescription.Text = EditRestrictionMessage
            End If
        ElseIf _currentStep = 2 Then
            If _cellActionsEnabled Then
                lblDescription.Text = SelectServerPrompt
            ElseIf _compactReportMode Then
                lblDescription.Text = SharedFolderPrompt
            End If
        ElseIf _currentStep = 3 Then
            If _cellActionsEnabled Then
                lblDescription.Text = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."
            ElseIf _compactReportMode Then
                lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            End If
        ElseIf _currentStep = 4 Then
            If _cellActionsEnabled Then
                lblDescription.Text = SharedFolderPrompt
            ElseIf _compactReportMode Then
                lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
            End If
        ElseIf _currentStep = 5 Then
            If _cellActionsEnabled Then
                lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            ElseIf _compactReportMode Then
                lblDescription.Text = FinishPrompt
            End If
        ElseIf _currentStep = 6 Then
            If _cellActionsEnabled Then
                lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
            End If
        ElseIf _currentStep = 7 Then
            If _cellActionsEnabled Then
                lblDescription.Text = FinishPrompt
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the task's host names for one enumeration type into the control's Text. Each record
    ''' overwrites the previous one, so the text ends as the last host read, or empty when there are
    ''' none.
    ''' </summary>
    Private Sub LoadHostNames(ByRef objListView As Object, ByRef sTaskId As String, ByRef sEnumType As String)
        Dim blnAddItem As Boolean
        Dim nPos As Short
        Dim objCon As Object = Nothing
        Dim objRs As Object = Nothing
        Dim sQuery As String = String.Empty
        Dim sHostName As String

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        DatabaseHelper.LockWindowUpdate(CInt(objListView.Handle.ToInt32))

        objCon = CreateObject("ADODB.Connection")

        sQuery = "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(sTaskId) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(sEnumType)

        ' Cleared first so that a task with no matching hosts, or a store that fails to open,
        ' leaves the text empty.
        objListView.Text = ""

        If OpenBackEndStore(objCon, "TempScheduleInfo") Then
            objRs = CreateObject("ADODB.Recordset")

            If NTFSAuditorCommon.mGlob.OpenRecordSet(objRs, sQuery, objCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                blnAddItem = objRs.EOF()

                While objRs.EOF() = False
                    sHostName = objRs("Host Name").Value

                    ' Drops everything up to the first backslash, so "DOM\HOST" becomes "HOST". A
                    ' name without a backslash gives 0, which is False, and is kept whole.
                    nPos = InStr(sHostName, "\")

                    If nPos Then
                        sHostName = Mid(sHostName, nPos + 1)
                    End If

                    objListView.Text = sHostName

                    objRs.MoveNext()
                End While

                NTFSAuditorCommon.mGlob.CloseRecordset(objRs, True)
            End If

            NTFSAuditorCommon.mGlob.CloseConnection(objCon)
        End If

        DatabaseHelper.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns False only when the count query runs and finds zero host rows for the task and type.
    ''' It returns True when rows exist, and also when the store cannot be opened.
    ''' </summary>
    Private Function IsHostListEmpty(ByRef sTaskId As String, ByRef sEnumType As String) As Boolean
        Dim bGoodConnection As Boolean
        Dim bReturn As Boolean

        Dim Connection As Object = Nothing
        Dim Recordset As Object = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        bGoodConnection = True

        Connection = CreateObject("ADODB.Connection")

        If OpenBackEndStore(Connection, "TempScheduleInfo") = True Then
            Recordset = CreateObject("ADODB.Recordset")
            ' Execute returns a new recordset that replaces the one created just above.
            Recordset = Connection.Execute("Select count(*) as FldCount from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(sTaskId) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(sEnumType))

            ' A non-zero state means the recordset is open, so FldCount is read only when the
            ' query produced a result.
            If CBool(Recordset.state) Then
                If Recordset("FldCount").Value = 0 Then
                    bGoodConnection = False
                End If
            End If

            NTFSAuditorCommon.mGlob.CloseConnection(Connection)
        End If

        bReturn = bGoodConnection

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns True as soon as one of the task's hosts has no row in the enumerator's status table
    ''' for the selected report. It returns False when every host has a status row, when there are
    ''' no hosts, or when the store cannot be opened.
    ''' </summary>
    Private Function AnyHostMissingStatus(ByRef sTaskId As String, _
                                            ByRef sEnumType As String, _
                                            ByRef sTaskType As String) As Boolean

        Dim bReturn As Boolean
        Dim sItemName As String
        Dim sSelectReportName As String
        Dim Connection As Object = Nothing
        Dim Recordset As Object = Nothing


        bReturn = False
        ' Takes the text after the first "-", so "X-Y" gives "Y". Without a "-", InStr returns 0
        ' and the whole string is used.
        sSelectReportName = Mid(sEnumType, InStr(sEnumType, "-") + 1)

        Connection = CreateObject("ADODB.Connection")

        If OpenBackEndStore(Connection, "TempScheduleInfo") = True Then
            Recordset = CreateObject("ADODB.Recordset")

            If NTFSAuditorCommon.mGlob.OpenRecordSet(Recordset, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(sTaskId) & " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(sEnumType), Connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                While Not Recordset.EOF()
                    sItemName = Recordset("Host Name").Value

                    ' Strips any prefix up to the first backslash, as LoadHostNames does, so the
                    ' name can be matched as "\\" plus the host in the status table's Src column.
                    If InStr(sItemName, "\") Then
                        sItemName = Mid(sItemName, InStr(sItemName, "\") + 1)
                    End If

                    If Not DatabaseHelper.HasData("Select * from [" & BackEndTablePrefix("Enumerator") & "tblStatus] where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & sItemName) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(sSelectReportName), sTaskType) Then
                        bReturn = True
                        ' Leaves the loop on the first missing host without calling MoveNext; the
                        ' recordset is still closed below.
                        Exit While
                    End If

                    Recordset.MoveNext()
                End While

                NTFSAuditorCommon.mGlob.CloseRecordset(Recordset, True)
            End If

            NTFSAuditorCommon.mGlob.CloseConnection(Connection)
        End If

        Return bReturn
    End Function
End Class
End Namespace
