' Loads a report task's saved folder and host data and drives the report-selection steps of a
' wizard form. The two database loaders pick MDB or SQL helpers from
' ADConnectionManager.BackEndDatabase and query the TempScheduleInfo store. They suspend list
' redraw and show a wait cursor, then release both at the end. Report categories fill a combo box
' whose item data GetSelectedCategory reads back, and PopulateReportTree builds the report tree
' from category names and "display;name" title strings. Two label updaters map the current wizard
' step and the user/group or shared-folder mode to header and description text.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shown as the step description for folder entry: step 2 in shared-folder mode and step 3 in
    ''' user/group mode, as chosen by UpdateDescriptionLabel2.
    ''' </summary>
    Const FolderPrompt As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths " & _
    "from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."



    ''' <summary>
    ''' Merges the tblSharedFoldersList rows for one report into both the list view and
    ''' colSharedFoldersList. A folder already in the collection has its settings overwritten and
    ''' its item refreshed through UpdateFolderListItem. A new folder gets a SharedFolderInfo and a
    ''' list item keyed by its lowercase path, and every loaded folder ends up checked.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef objListView As System.Windows.Forms.ListView, ByRef strREportID As String, ByRef colSharedFoldersList As Collection)

        ' Errors are swallowed for the whole method, and the existence test below depends on it. A
        ' missing collection key raises an error that is only seen through Err.Number.
        On Error Resume Next

        Dim blnSchChangeIncludeSubFolders As Boolean
        Dim intSchSubFolderLevel As Short

        Dim objTempConnection As Object = Nothing
        Dim objTempRecordSet As Object = Nothing
        Dim blnTempConnectionOpen As Boolean = False
        Dim blnTempRecordSetOpen As Boolean = False
        Dim objListItem As System.Windows.Forms.ListViewItem
        Dim strSharedFolderName As String
        Dim strsql As String
        Dim blnEOF As Boolean
        Dim objSharedFolderInfo As SharedFolderInfo
        Dim strDBPath As String = String.Empty

        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Redraw of the list view stays suspended until LockWindowUpdate(0) near the end, so both
        ' calls must stay paired on every path through the method.
        DatabaseHelper.LockWindowUpdate(objListView.Handle.ToInt32)

        ' Backend MDB opens a connection by database name and uses bare table names. Backend SQL
        ' uses the Ex helpers and prefixes table names with strDBPath. For any other value no
        ' connection opens and nothing is loaded.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objTempConnection = CreateObject("ADODB.Connection")
            blnTempConnectionOpen = NTFSAuditorCommon.mGlob.OpenConnection(objTempConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnTempConnectionOpen = DatabaseHelper.OpenDBConnectionEx(objTempConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strDBPath = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        strsql = "Select * from [" & strDBPath & "tblSharedFoldersList] where " & "[ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strREportID)
        If blnTempConnectionOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objTempRecordSet = CreateObject("ADODB.Recordset")
                blnTempRecordSetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(objTempRecordSet, strsql, objTempConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnTempRecordSetOpen = mGlob.OpenRecordsetEx(objTempConnection, objTempRecordSet, strsql)
            End If

            If blnTempRecordSetOpen Then
                blnEOF = objTempRecordSet.EOF
                Do While Not objTempRecordSet.EOF
                    strSharedFolderName = objTempRecordSet("Folder Path").Value
                    ' Clearing first makes Err.Number below reflect only the collection lookup,
                    ' not an earlier failure in this iteration.
                    Err.Clear()

                    ' Collection keys compare case-insensitively, so the lowercase path finds an
                    ' entry added under the original-case path. On a miss the error is skipped and
                    ' the Else branch treats the row as a new folder.
                    objSharedFolderInfo = colSharedFoldersList(LCase(strSharedFolderName))

                    If Err.Number = 0 Then
                        objSharedFolderInfo.IncludeSubFolders = objTempRecordSet("Include subFolders").Value
                        objSharedFolderInfo.SubFolderLevel = objTempRecordSet("Folder Level").Value

                        ' The list item is found by its lowercase key, the same key used when
                        ' items are added in the Else branch.
                        UpdateFolderListItem(objListView.Items.Item(LCase(strSharedFolderName)), strSharedFolderName, objTempRecordSet("Include subfolders").Value, objTempRecordSet("Folder Level").Value, colSharedFoldersList)

                    Else
                        objSharedFolderInfo = New SharedFolderInfo()
                        ' Key is the lowercase path and text is the path as stored, so later
                        ' Items.Item(LCase(...)) lookups find this item.
                        objListItem = objListView.Items.Add(LCase(strSharedFolderName), strSharedFolderName, "")

                        ' The item's Tag carries the row's domain name as a string.
                        objListItem.Tag = objTempRecordSet("DomainName").Value.ToString

                        blnSchChangeIncludeSubFolders = objTempRecordSet("Include subFolders").Value
                        objSharedFolderInfo.IncludeSubFolders = blnSchChangeIncludeSubFolders

                        intSchSubFolderLevel = objTempRecordSet("Folder Level").Value
                        objSharedFolderInfo.SharedFolderName = objTempRecordSet("Folder Path").Value
                        ' A freshly added item has only its main subitem, so the Insert branch
                        ' normally runs. Under Option Strict Off the Boolean becomes "True" or
                        ' "False" text.
                        If objListItem.SubItems.Count > 1 Then
                            objListItem.SubItems.Item(1).Text = blnSchChangeIncludeSubFolders
                        Else
                            objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, blnSchChangeIncludeSubFolders))
                        End If
                        ' Column 2 depends on both settings: include and level 3 shows "3" with
                        ' SubFolderLevel 3, include and level 0 shows "All" with level 0, and no
                        ' include shows "Not Applicable". Include with a negative level matches
                        ' neither inner branch, so no column 2 is written.
                        If blnSchChangeIncludeSubFolders Then
                            If intSchSubFolderLevel > 0 Then
                                If objListItem.SubItems.Count > 2 Then
                                    objListItem.SubItems.Item(2).Text = intSchSubFolderLevel
                                Else
                                    objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, intSchSubFolderLevel))
                                End If
                                objSharedFolderInfo.SubFolderLevel = intSchSubFolderLevel

                            ElseIf intSchSubFolderLevel = 0 Then
                                If objListItem.SubItems.Count > 2 Then
                                    objListItem.SubItems.Item(2).Text = "All"
                                Else
                                    objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If
                                objSharedFolderInfo.SubFolderLevel = 0
                            End If
                        Else
                            If objListItem.SubItems.Count > 2 Then
                                objListItem.SubItems.Item(2).Text = "Not Applicable"
                            Else
                                objListItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                            End If
                        End If

                        ' Keyed by the row's path; a duplicate key raises an error that On Error
                        ' Resume Next skips, leaving the first entry in place.
                        colSharedFoldersList.Add(objSharedFolderInfo, objSharedFolderInfo.SharedFolderName)

                    End If
                    ' Clears any error left by this row so it cannot affect the next iteration's
                    ' lookup test.
                    Err.Clear()

                    ' Runs for both new and existing folders, so every folder saved for the report
                    ' is shown checked.
                    objListView.Items.Item(LCase(strSharedFolderName)).Checked = True

                    objTempRecordSet.MoveNext()
                Loop

                ' Recordset and connection are closed with the helper that matches the backend
                ' used to open them, recordset first.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(objTempRecordSet, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(objTempRecordSet)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(objTempConnection)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(objTempConnection)
            End If
        End If

        ' Ends the redraw suspension from the start of the method and restores the normal cursor.
        DatabaseHelper.LockWindowUpdate(0)
        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub


#Region "Treeview for Report Selection"

    ''' <summary>
    ''' Populates all the reports into the treeview. 
    ''' </summary>
    ''' <param name="intReportCatID">Already selected report category.</param>
    ''' <param name="blnLevel">Specifies whether a single node or more than one nodes should be created</param>
    ''' <param name="strNodeType">Specifies the image to be added for the nodes when created.Default value is set to "unchecked" node</param>
    Private Sub PopulateReportTree(ByRef intReportCatID As Short, Optional ByVal blnLevel As Boolean = True, Optional ByVal strNodeType As String = "unchecked")

        Dim intCount As Short
        Dim intCount2 As Short
        Dim ParentNode As System.Windows.Forms.TreeNode = Nothing
        Dim ChildNode As System.Windows.Forms.TreeNode = Nothing
        Dim objReportsObject As Object
        Dim strTempArray() As String = Nothing
        Dim strTempArray1() As String = Nothing
        Dim strReportName, strReportDisplay As String

        ' The tree is cleared first, so each call rebuilds it from scratch rather than appending.
        tvwReports.Nodes.Clear()

        If blnLevel = True Then
            tvwReports.ShowRootLines = True
            tvwReports.ShowLines = True
            tvwReports.ShowPlusMinus = True
            tvwReports.Indent = 20
        End If

        objReportsObject = New NTFSAuditorManager.Reports
        objReportsObject.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        ' Category ID 2 loads every category name the Reports object returns for that ID. Any
        ' other ID yields a one-element list: ReportNameFilter when it is non-empty, otherwise the
        ' category from GetReportCategory.
        If intReportCatID = 2 Then
            strTempArray = objReportsObject.GetReportCategoryNamesForID(intReportCatID)
        Else
            If Not DatabaseHelper.ISEmpty(ReportNameFilter) Then
                ReDim strTempArray(0)
                strTempArray(0) = ReportNameFilter
            Else
                ReDim strTempArray(0)
                strTempArray(0) = GetReportCategory()
            End If
        End If

        For intCount = 0 To UBound(strTempArray)

            If blnLevel = True Then
                ' Root node key and text are the category name; strNodeType is used as both the
                ' image key and the selected-image key.
                ParentNode = tvwReports.Nodes.Add(strTempArray(intCount), strTempArray(intCount), strNodeType, strNodeType)
            End If

            ' GStr_Tab is set to "Reports-" plus the category just before GetReportTitles, which
            ' takes no argument, so this order is kept for each category.
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & strTempArray(intCount)
            ' Always the first category name, whatever the loop index.
            SelectedBuiltinReportName = strTempArray(0)

            strTempArray1 = objReportsObject.GetReportTitles
            For intCount2 = 0 To UBound(strTempArray1)
                ' Each title is split at its first ";": "Folder Access;RptFA" gives display text
                ' "Folder Access" and node key "RptFA".
                strReportDisplay = Mid(strTempArray1(intCount2), 1, InStr(strTempArray1(intCount2), ";") - 1)
                strReportName = Mid(strTempArray1(intCount2), InStr(strTempArray1(intCount2), ";") + 1)

                If blnLevel = True Then
                    If strNodeType <> "unchecked" Then
                        ChildNode = ParentNode.Nodes.Add(strReportName, strReportDisplay, strNodeType, strNodeType)
                    Else
                        ChildNode = ParentNode.Nodes.Add(strReportName, strReportDisplay, strNodeType, strNodeType)
                    End If
                Else
                    ' With blnLevel False, report nodes go straight under the root with no
                    ' category parent.
                    ChildNode = tvwReports.Nodes.Add(strReportName, strReportDisplay, strNodeType, strNodeType)
                End If
                ' The node's Tag carries the report's description, looked up by report name.
                ChildNode.Tag = objReportsObject.GetReportDescription(strReportName)
            Next
            ' ParentNode stays Nothing when blnLevel is False, so only grouped trees expand.
            If Not ParentNode Is Nothing Then
                ParentNode.Expand()
            End If
        Next
        If tvwReports.Nodes.Count > 0 Then
            tvwReports.Nodes.Item(0).EnsureVisible()
            tvwReports.Refresh()
            ' For category 2 the first root node is selected and the click handler is called
            ' directly with MouseButtons.None, so its selection logic runs without a user click.
            If intReportCatID = 2 Then
                tvwReports.SelectedNode = tvwReports.Nodes.Item(0)
                tvwReports_NodeMouseClick(tvwReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If
        objReportsObject = Nothing
        strTempArray1 = Nothing
        strTempArray = Nothing
    End Sub

#End Region

#Region "Report Category ComboBox Selection Loader"

    ''' <summary>
    ''' Rebuilds the category combo box with a placeholder item whose data is 0, followed by one
    ''' item per category. intIndex selects the starting item; the default 0 selects the
    ''' placeholder.
    ''' </summary>
    Private Sub PopulateReportCategories(Optional ByVal intIndex As Short = 0)

        Dim strReportCategoryName() As String

        Dim intCount As Short
        Dim objReportsObject As Object = New NTFSAuditorManager.Reports
        objReportsObject.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        cboReportCategory.Items.Clear()

        cboReportCategory.Items.Add(New VB6.ListBoxItem("-- Select a report category --", 0))
        strReportCategoryName = objReportsObject.GetDisplayNameOfReportCategories

        For intCount = 0 To UBound(strReportCategoryName)
            ' Each entry is "display;id": "Permissions;3" yields text "Permissions" and item data
            ' 3, with the ID text converted to Short implicitly.
            Dim strReportCategDisplay As String = Mid(strReportCategoryName(intCount), 1, InStr(strReportCategoryName(intCount), ";") - 1)
            Dim intReportCateg As Short = Mid(strReportCategoryName(intCount), InStr(strReportCategoryName(intCount), ";") + 1)
            cboReportCategory.Items.Add(New VB6.ListBoxItem(strReportCategDisplay, intReportCateg))
        Next

        ' The placeholder added above makes the count at least 1, so an index is always applied.
        If cboReportCategory.Items.Count > 0 Then
            cboReportCategory.SelectedIndex = intIndex
        End If

        objReportsObject = Nothing
        strReportCategoryName = Nothing
    End Sub

#End Region

#Region "Selection of Report Category"

    ''' <summary>
    ''' Returns the item data of the selected combo entry as a ReportCategory. With no selection
    ''' lngTemp keeps its default 0, the same value the placeholder carries, so 0 means no category
    ''' in both cases.
    ''' </summary>
    Private Function GetSelectedCategory() As ReportCategory

        Dim intReturnType As ReportCategory
        Dim lngTemp As ReportCategory
        If cboReportCategory.Items.Count > 0 Then
            If cboReportCategory.SelectedIndex >= 0 Then
                lngTemp = VB6.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex)
            End If
        End If
        intReturnType = lngTemp

        Return intReturnType

    End Function

#End Region

#Region "Change Actions displayed in Wizard label"

    ''' <summary>
    ''' Sets the wizard header for the current step. User/group mode has an extra User/Group
    ''' Selection step at 2, so each later title comes one step later than in shared-folder mode.
    ''' Steps 6 and 7 both show Summary for user/group. If neither mode flag is set, steps 2 and up
    ''' leave the header unchanged.
    ''' </summary>
    Private Sub UpdateActionLabel2()

        ' Step 0 clears both labels and shows the report-selection prompt in lblInfo instead.
        If _currentStep2 = 0 Then
            lblAction.Text = Nothing
            lblDescription.Text = Nothing
            lblInfo.Text = ReportSelectionPrompt

        ElseIf _currentStep2 = 1 Then
            lblAction.Text = ReportSelectionTitle

        ElseIf _currentStep2 = 2 Then
            If IsUserGroupMode Then
                lblAction.Text = ": User/Group Selection"
            ElseIf IsSharedFolderMode Then
                lblAction.Text = ": Shared Folder Selection"
            End If

        ElseIf _currentStep2 = 3 Then
            If IsUserGroupMode Then
                lblAction.Text = ": Shared Folder Selection"
            ElseIf IsSharedFolderMode Then
                lblAction.Text = ": Delivery Options"
            End If

        ElseIf _currentStep2 = 4 Then
            If IsUserGroupMode Then
                lblAction.Text = ": Delivery Options"
            ElseIf IsSharedFolderMode Then
                lblAction.Text = ": Schedule Settings"
            End If

        ElseIf _currentStep2 = 5 Then
            If IsUserGroupMode Then
                lblAction.Text = ": Schedule Settings"
            ElseIf IsSharedFolderMode Then
                lblAction.Text = ": Summary"
            End If

        ElseIf _currentStep2 = 6 Then
            If IsUserGroupMode Then
                lblAction.Text = ": Summary"
            End If

        ElseIf _currentStep2 = 7 Then
            If IsUserGroupMode Then
                lblAction.Text = ": Summary"
            End If
        End If

        ' Places lblAction 10 twips to the right of lblInfo's right edge: the left and width are
        ' converted to twips, 10 is added, and the sum goes back to pixels.
        lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10))

    End Sub

#End Region

#Region "Change Description displayed based on the current wizard step"

    ''' <summary>
    ''' Sets the description text for the current step with the same one-step shift between the two
    ''' modes as UpdateActionLabel2. Step 0 is not handled here because UpdateActionLabel2 already
    ''' clears the description.
    ''' </summary>
    Private Sub UpdateDescriptionLabel2()
        If _currentStep2 = 1 Then
            ' Only the "Create" mode shows the selection instruction; any other mode shows the
            ' permissions edit warning.
            If gTaskSettings.Mode = "Create" Then
                lblDescription.Text = "Select the desired report to proceed." & Space(1) & SingleReportCategoryWarning
            Else
                lblDescription.Text = PermissionsEditWarning
            End If

        ElseIf _currentStep2 = 2 Then
            If IsUserGroupMode Then
                lblDescription.Text = ServerSelectionText
            ElseIf IsSharedFolderMode Then
                lblDescription.Text = FolderPrompt

            End If

        ElseIf _currentStep2 = 3 Then
            If IsUserGroupMode Then
                lblDescription.Text = FolderPrompt
            ElseIf IsSharedFolderMode Then
                lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."

            End If

        ElseIf _currentStep2 = 4 Then
            If IsUserGroupMode Then
                lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."

            ElseIf IsSharedFolderMode Then
                lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
            End If

        ElseIf _currentStep2 = 5 Then
            If IsUserGroupMode Then
                lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
            ElseIf IsSharedFolderMode Then
                lblDescription.Text = FinishHint
            End If

        ElseIf _currentStep2 = 6 Then
            If IsUserGroupMode Then
                lblDescription.Text = FinishHint
            End If
        ElseIf _currentStep2 = 7 Then
            If IsUserGroupMode Then
                lblDescription.Text = FinishHint
            End If
        End If
    End Sub

#End Region

#Region "Load List View Item Details for FIles,Folders and Shares"


    ''' <summary>
    ''' Reads the host rows saved for one report and object type, and writes the host name into the
    ''' Text of the late-bound control passed in. The text is cleared first and overwritten for each
    ''' row, so after the loop it holds the last row's host, or stays empty when no row matches.
    ''' </summary>
    Private Sub LoadHostNames(ByRef objListViewItems As Object, ByRef strReportID As String, ByRef strObjectType As String)

        Dim objTempConnection As Object = Nothing
        Dim objTempRecordSet As Object = Nothing
        Dim blnTempConnectionOpen As Boolean = False
        Dim blnTempRecordSetOpen As Boolean = False
        Dim strObjectName As String
        Dim strsql As String
        Dim blnEOF As Boolean
        Dim strDBPath As String = String.Empty

        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' As in LoadSharedFolders, this call pairs with LockWindowUpdate(0) at the end to suspend
        ' redraw of the passed control.
        DatabaseHelper.LockWindowUpdate(objListViewItems.Handle.ToInt32)

        objListViewItems.Text = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objTempConnection = CreateObject("ADODB.Connection")
            blnTempConnectionOpen = NTFSAuditorCommon.mGlob.OpenConnection(objTempConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnTempConnectionOpen = DatabaseHelper.OpenDBConnectionEx(objTempConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strDBPath = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        ' The report ID is compared with the [Report Name] column, and both values are quoted by
        ' the Quotes helper.
        strsql = "Select * from [" & strDBPath & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID) & _
        " And [Enum Object Type] = " & NTFSAuditorCommon.mGlob.Quotes(strObjectType)
        If blnTempConnectionOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objTempRecordSet = CreateObject("ADODB.Recordset")
                blnTempRecordSetOpen = NTFSAuditorCommon.mGlob.OpenRecordSet(objTempRecordSet, strsql, objTempConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnTempRecordSetOpen = mGlob.OpenRecordsetEx(objTempConnection, objTempRecordSet, strsql)
            End If

            If blnTempRecordSetOpen Then
                blnEOF = objTempRecordSet.EOF
                Do While Not objTempRecordSet.EOF
                    strObjectName = objTempRecordSet("Host Name").Value

                    ' Text up to and including the first backslash is dropped: "CORP\FS01" becomes
                    ' "FS01". A name with no backslash is kept whole.
                    Dim intTempIndex As Short = InStr(strObjectName, "\")
                    If Not intTempIndex = 0 Then
                        strObjectName = Mid(strObjectName, intTempIndex + 1)
                    End If

                    objListViewItems.Text = strObjectName

                    objTempRecordSet.MoveNext()
                Loop

                ' Closes the recordset and then the connection with the helpers that match the
                ' backend, mirroring LoadSharedFolders.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(objTempRecordSet, True)
                Else
                    Call DatabaseHelper.CloseRecordsetEx(objTempRecordSet)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(objTempConnection)
            Else
                Call DatabaseHelper.CloseDBConnectionEx(objTempConnection)
            End If
        End If
        DatabaseHelper.LockWindowUpdate(0)
        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


    End Sub

#End Region

End Class
End Namespace
