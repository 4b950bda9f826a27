Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents _selectServerOption As System.Windows.Forms.RadioButton

#Region "Enumerate Accounts Helper Functions"

    '*****************************Enumerate Accounts*****************************
    Private Sub EnumerateReportHosts(ByRef ReportName As String, ByRef EnumObjType As String)
        'Arrays for storing selected host names..
        Dim ArrComputerName() As String
        Dim objAccountsPickerTemp As Object
        Dim ObjDBConn As Object
        Dim objRS1 As Object
        'Keep a flag to check empty recordset..
        Dim IsEmptyRecordSet As Boolean
        Dim intIndex As Short
        Dim strConnectedServer As String

        IsEmptyRecordSet = True

        ObjDBConn = Nothing
        objRS1 = Nothing

        'Create the object for Database connection
        ObjDBConn = CreateObject("ADODB.Connection")

        'Open the database connection
        If (OpenBackEndStore(ObjDBConn, "TempScheduleInfo")) Then
            '*******Open a recordset for temp report host names
            'Create the object for resultset
            objRS1 = CreateObject("ADODB.Recordset")
            ' Client-side cursor so RecordCount returns the real row count, which sizes
            ' ArrComputerName below. A server-side forward-only cursor would not give a usable
            ' count.
            objRS1.CursorLocation = NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient
            'open a recordset of temp table to get the hostnames..
            If (OpenRecordSet(objRS1, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(ReportName) & _
                " And [Enum Object Type] = " & Quotes(EnumObjType), ObjDBConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)) Then

                'Check for the Eof. If EOF, then there are no host names
                IsEmptyRecordSet = objRS1.EOF

                'If the Eof is false then move first and store the value in the array
                If (IsEmptyRecordSet = False) Then
                    ' These are shared settings on the global data handler. They stay set for
                    ' every later user of it after this method returns.
                    StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
                    objAccountsPickerTemp = New NTFSAuditorManager.Enumerator()
                    objAccountsPickerTemp.GObj_DataHandler = StartupHelpers.GObj_DataHandler

                    'Check for database type..
                    'MDB file
                    If (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                        'Check for the database and tables and if all the tables are
                        'not present create it..
                        StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL) Then
                        ' The SQL Server branch only checks tables. The MDB branch can also create
                        ' the database. Any other back end does neither.
                        StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If

                    'Copy the host names list values to the array..
                    ReDim ArrComputerName(CInt(objRS1.recordcount - 1))
                End If
                'Loop through the recordset of selected report hosts..
                While Not (objRS1.EOF)
                    ' Strips the domain prefix at the first backslash, for example "CORP\FS01"
                    ' becomes "FS01".
                    strConnectedServer = objRS1("Host Name").Value
                    If (InStr(strConnectedServer, "\") <> 0) Then
                        strConnectedServer = Mid(strConnectedServer, InStr(strConnectedServer, "\") + 1)
                    End If
                    ' ArrComputerName is sized only for a non-empty recordset, and the loop does
                    ' not run when it is empty. intIndex starts at 0.
                    ArrComputerName(intIndex) = strConnectedServer
                    intIndex = intIndex + 1
                    objRS1.MoveNext()
                End While

                'Close the recordset
                CloseRecordset(objRS1, True)
            End If
            'close the connection
            CloseConnection(ObjDBConn)
        End If

        'If the recordset is not empty Then call collect procedure
        'to store the values in the collection object
        If (IsEmptyRecordSet = False) Then
            'Collect the accounts into a collection (no user names or passwords: the current credentials)
            objAccountsPickerTemp.Collect(ArrComputerName, New String(UBound(ArrComputerName)) {}, New String(UBound(ArrComputerName)) {}, False)
        End If

        objAccountsPickerTemp = Nothing
        Erase ArrComputerName
    End Sub

    Private Sub LoadAccountsFromHosts(ByRef lvwTempLvw As System.Windows.Forms.ListView, ByRef strTempReportName As String, ByRef strTempTaskName As String)
        Dim objRSHostList As Object
        Dim objDBConn As Object
        Dim strComputerName As String
        Dim strAccountTypes As String

        ' A failure for one host does not stop the loop, and the button states are still refreshed
        ' at the end.
        On Error Resume Next

        strComputerName = ""
        strAccountTypes = ""
        objRSHostList = Nothing
        objDBConn = Nothing

        'Build the list of the selected account types..
        If (chkUser.CheckState = System.Windows.Forms.CheckState.Checked) Then
            ' Builds a quoted, comma-separated list such as 'User','<global group caption>'. The
            ' group entries use the check box captions, so renaming a caption changes the value
            ' passed on.
            strAccountTypes = strAccountTypes & "'User',"
        End If
        If (chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked) Then
            strAccountTypes = strAccountTypes & "'" & chkGlobalGroup.Text & "',"
        End If
        If (chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked) Then
            strAccountTypes = strAccountTypes & "'" & chkLocalGroup.Text & "',"
        End If
        If (ISEmpty(strAccountTypes) = False) Then
            ' Drops the trailing comma. With no box checked the list stays empty and is passed
            ' that way.
            strAccountTypes = Strings.Left(strAccountTypes, Len(strAccountTypes) - 1)
        End If

        'Create the object for connection
        objDBConn = CreateObject("ADODB.Connection")
        'Open the database connection
        If (OpenBackEndStore(objDBConn, "TempScheduleInfo")) Then
            'Create the object for resultset
            objRSHostList = CreateObject("ADODB.Recordset")

            'open a recordset of the host list to get the hosts for the report..
            If (OpenRecordSet(objRSHostList, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strTempReportName) & _
                " And [Enum Object Type] = " & Quotes("Reports-Enumeration-UserGroups"), objDBConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)) Then
                While Not (objRSHostList.EOF)

                    ' Same domain-prefix stripping as in EnumerateReportHosts, for example
                    ' "CORP\FS01" becomes "FS01".
                    strComputerName = objRSHostList("Host Name").Value
                    If (InStr(strComputerName, "\") <> 0) Then
                        strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                    End If

                    ' Called once per host, so one report with three hosts loads the grid three
                    ' times.
                    LoadAllAccountsListToListView(dgAccountList, strComputerName, strAccountTypes, strTempTaskName)

                    objRSHostList.MoveNext()
                End While
                CloseRecordset(objRSHostList, True)
            End If
            CloseConnection(objDBConn)
        End If

        UpdateButtonStates()
    End Sub

    Private Sub LoadAccountsList(ByRef LvTempLv As System.Windows.Forms.ListView, ByRef strTempReportName As String, ByRef strTempTaskName As String)
        Dim objRSTemp As Object
        Dim objDBConn As Object

        objRSTemp = Nothing
        objDBConn = Nothing
        ' Cleared first, so the list stays empty if the database cannot be opened.
        LvTempLv.Items.Clear()

        'Create the object for connection
        objDBConn = CreateObject("ADODB.Connection")
        'Open the database connection
        If (OpenBackEndDb(objDBConn, strTempTaskName)) Then
            'Create the object for resultset
            objRSTemp = CreateObject("ADODB.Recordset")
            'open a recordset of tblAccountsList to get the AccountsListed for the Reportid..
            If (OpenRecordSet(objRSTemp, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblAccountsList] where " & _
                "[ReportID] = " & Quotes(strTempReportName), objDBConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)) Then
                While Not (objRSTemp.EOF)
                    ' The key is the lower-cased account name, and the displayed text keeps its
                    ' original case.
                    LvTempLv.Items.Add(LCase(objRSTemp("Account Name").Value), objRSTemp("Account Name").Value, "")
                    objRSTemp.MoveNext()
                End While
                CloseRecordset(objRSTemp, True)
            End If
            CloseConnection(objDBConn)
        End If

        ' Remove is enabled only when the selected list has entries.
        If (LvTempLv.Items.Count > 0) Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If
    End Sub

    Private Sub SaveSelectedAccounts(ByVal strTempReportName As String, ByVal strTempReportType As String, ByVal strTempTaskName As String)
        Dim objDBConn As Object
        Dim objRSTemp As Object
        Dim strComputerName As String

        objDBConn = Nothing
        objRSTemp = Nothing
        strComputerName = Nothing

        'Create the object for connection
        objDBConn = CreateObject("ADODB.Connection")
        'Open the database connection
        If (OpenBackEndDb(objDBConn, strTempTaskName)) Then
            'Create the object for resultset
            objRSTemp = CreateObject("ADODB.Recordset")

            'open a recordset of the host list to get the records..
            If (OpenRecordSet(objRSTemp, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strTempReportType), objDBConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)) Then
                While Not (objRSTemp.EOF)
                    strComputerName = objRSTemp("Host Name").Value

                    ' Receives the whole selected list once for every host of the report type.
                    ' Host names are passed with any "DOMAIN\" prefix left in place.
                    SaveAccountsList(lvwSelectedAccounts, strTempReportName, strTempReportType, strComputerName, strTempTaskName, BackEndTablePrefix("TempScheduleInfo"))

                    objRSTemp.MoveNext()
                End While
                CloseRecordset(objRSTemp, True)
            End If
            CloseConnection(objDBConn)
        End If
    End Sub

    Private Sub AddSingleRowIntoLv(ByRef lvwAddAccnt As System.Windows.Forms.ListView, ByRef singleRow As System.Windows.Forms.ListViewItem)
        Dim objLvItem As System.Windows.Forms.ListViewItem

        objLvItem = lvwAddAccnt.Items.Add(singleRow.Name, singleRow.Text, "")
        If (objLvItem.SubItems.Count > 1) Then
            objLvItem.SubItems.Item(1).Text = singleRow.SubItems(1).Text
        Else
            ' Sub item 1 is the Account Type column. The source item must have at least two sub
            ' items.
            objLvItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, singleRow.SubItems(1).Text))
        End If

    End Sub

    Private Sub UpdateButtonStates()
        'Enable/Disable the Add/Remove buttons
        If dgAccountList.Rows.Count > 0 Then
            cmdAddAccntToList.Enabled = True
            cmdShowAccounts.Enabled = True

            chkUser.Enabled = True
            chkLocalGroup.Enabled = True
            chkGlobalGroup.Enabled = True
        Else
            cmdAddAccntToList.Enabled = False
            cmdShowAccounts.Enabled = False

            chkUser.Enabled = False
            chkLocalGroup.Enabled = False
            chkGlobalGroup.Enabled = False
        End If

        If lvwSelectedAccounts.Items.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If
    End Sub

    Private Sub InitializeAccountListViews()
        'Sort the AccountsList Listview
        lvwAccountsList.Sort()

        'Set the Sort order as Ascending
        lvwAccountsList.Sorting = System.Windows.Forms.SortOrder.Ascending

        'Show/Hide the selection
        lvwAccountsList.HideSelection = False

        'Sort the values
        lvwAccountsList.Sort()

        'Display labels are not editable
        lvwAccountsList.LabelEdit = False

        'Open the List view control in the Report mode
        lvwAccountsList.View = System.Windows.Forms.View.Details

        'Set the FullrowSelect property to True
        lvwAccountsList.FullRowSelect = True

        'Adding the required columns and columnwidths in the List view with two columns in it
        lvwAccountsList.Columns.Add("Account Name")
        lvwAccountsList.Columns.Add("Account Type")
        ' Splits the width 60/40. The twips round trip cancels out, so a 400 px list gets 240 and
        ' 160 px columns.
        lvwAccountsList.Columns.Item(0).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwAccountsList.Width) * 0.6))
        lvwAccountsList.Columns.Item(1).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwAccountsList.Width) * 0.4))

        'Sort the SelectedAccountsList Listview
        lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending

        'Sort the lvwSelectedAccounts Listview
        lvwSelectedAccounts.Sort()

        'Show/Hide the selection
        lvwSelectedAccounts.HideSelection = False

        'Display labels are not editable
        lvwSelectedAccounts.LabelEdit = False

        'Set the FullrowSelect property to True
        lvwSelectedAccounts.FullRowSelect = True

        'Open the List view control in the Report mode
        lvwSelectedAccounts.View = System.Windows.Forms.View.Details

        'Adding the required columns and columnwidths in the List view with two columns in it
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")
        lvwSelectedAccounts.Columns.Item(0).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6))
        lvwSelectedAccounts.Columns.Item(1).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4))
    End Sub

    Private Sub RemoveItemAt(ByRef lvwRmvAcnt As System.Windows.Forms.ListView, ByRef indexToRemove As Integer)
        lvwRmvAcnt.Items.RemoveAt(indexToRemove)
    End Sub

    Private Sub AddAccountRow(ByRef lvwAddAccnt As System.Windows.Forms.ListView, ByRef singleRow As System.Windows.Forms.DataGridViewRow)
        Dim objLvItem As System.Windows.Forms.ListViewItem

        ' Cells 0 (name) and 1 (type) must hold values, because ToString on Nothing throws.
        objLvItem = lvwAddAccnt.Items.Add(singleRow.Cells(0).Value.ToString, singleRow.Cells(0).Value.ToString, "")
        If (objLvItem.SubItems.Count > 1) Then
            objLvItem.SubItems.Item(0).Text = singleRow.Cells(1).Value.ToString
        Else
            ' Items.Add creates one sub item (the name), so the type normally goes in as sub item
            ' 1 through this branch.
            objLvItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, singleRow.Cells(1).Value.ToString))
        End If
    End Sub

    'Add the selected accounts into the Selected list
    Private Sub AddSelectedAccounts(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddAccntToList.Click
        Dim i As Long
        Dim Flag As Boolean

        If (dgAccountList.Rows.Count > 0) Then
            If (dgAccountList.SelectedRows.Count > 0) Then
                For i = 0 To dgAccountList.SelectedRows.Count - 1
                    'Check for duplicate entry
                    Flag = ListItemPresent(lvwSelectedAccounts, dgAccountList.SelectedRows.Item(i).Cells(0).Value.ToString)

                    If (Flag = False) Then
                        'Add the value in selected value to the Final pane
                        AddAccountRow(lvwSelectedAccounts, dgAccountList.SelectedRows.Item(i))

                        ' Selects the last item in the list. Earlier selections are not cleared.
                        lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count - 1).Selected = True

                        ' Argument order matters: the task name goes in as the report name, the
                        ' selected report node name as the report type, and the temp schedule
                        ' database name as the task name. tvwReports must have a selected node
                        ' here.
                        SaveSelectedAccounts(Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, BackEndDbName("TempScheduleInfo"))
                    End If
                Next
            End If
        End If

        'Enable\Disable the AddRemove button
        UpdateButtonStates()
    End Sub


    'Remove the selected account from the Selected list
    Private Sub RemoveSelectedAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccntFromList.Click
        If (lvwSelectedAccounts.Items.Count > 0) Then
            ' Only the first selected item is removed per click. Its database row is deleted
            ' before the list item, while SelectedItems(0) still refers to that account.
            If (lvwSelectedAccounts.SelectedItems.Count > 0) Then
                'Remove the account from Tbl_AccountsList table
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Zap("tblAccountsList", StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), "[ReportID] = " & Quotes(tvwReports.SelectedNode.Name) & _
                        " And [Account Name] = " & Quotes(lvwSelectedAccounts.SelectedItems.Item(0).Text))
                Else
                    DatabaseHelper.ZapSQLTable("[" & BackEndTablePrefix("TempScheduleInfo") & "tblAccountsList]", BackEndDbName("TempScheduleInfo"), "[ReportID] = " & Quotes(tvwReports.SelectedNode.Name) & " And [Account Name] = " & Quotes(lvwSelectedAccounts.SelectedItems.Item(0).Text))
                End If

                'Remove the listview value
                RemoveItemAt(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems.Item(0).Index)

                'This also removes the last index and activates the next entry
                If (lvwSelectedAccounts.Items.Count > 0) Then
                    ' Selecting the last remaining item lets repeated clicks keep removing without
                    ' reselecting.
                    lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
            End If
        End If

        'Enable\Disable the AddRemove button
        UpdateButtonStates()
    End Sub

#End Region

    Private Sub InitializeFolderListView(ByRef lvwSFTemp As System.Windows.Forms.ListView)
        'Sort the Foldersname and subfolder name depending on their values.
        'Set the Sort order as Ascending
        lvwSFTemp.Sorting = System.Windows.Forms.SortOrder.Ascending
        lvwSFTemp.Sort()

        'Display labels are not editable
        lvwSFTemp.LabelEdit = False

        'Set the FullrowSelect property to True
        lvwSFTemp.FullRowSelect = True

        'Have checkboxes in the list view
        lvwSFTemp.CheckBoxes = True

        'Show/Hide the selection
        lvwSFTemp.HideSelection = False

        'Open the List view control in the Report mode
        lvwSFTemp.View = System.Windows.Forms.View.Details

        'Clear the items from the list view
        lvwSFTemp.Items.Clear()

        'Adding the required columns and columnwidths in the List view with three columns in it
        lvwSFTemp.Columns.Add("Folder Path")
        lvwSFTemp.Columns.Add("Include sub-folders")
        lvwSFTemp.Columns.Add("Folder level")

        ' Splits the width 60/20/20, so a 500 px list gets 300, 100 and 100 px columns.
        lvwSFTemp.Columns.Item(0).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSFTemp.Width) * 0.6))
        lvwSFTemp.Columns.Item(1).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSFTemp.Width) * 0.2))
        lvwSFTemp.Columns.Item(2).Width = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lvwSFTemp.Width) * 0.2))
    End Sub

    '******************************************************************
    'Arguments:
    'Return Type - None
    'Description: Adds the Folder Path into the list view
    '******************************************************************
    Private Sub AddFolderFromPath(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        Dim strFolderName As String
        Dim strTemp As String
        Dim ComputerName As String
        Dim objErrInfo As Object
        Dim ListValue As String
        Dim DomPlusCompName As String
        Dim TotalNoOfComponents As String

        On Error GoTo cmdAddFolder_Click_Error

        strFolderName = ""
        ComputerName = ""
        ListValue = ""
        objErrInfo = Nothing
        DomPlusCompName = ""
        TotalNoOfComponents = ""

        'Get valid Folder name
        strFolderName = Trim(txtFolderPath.Text)

        'Remove the last "\" from the folder name
        If (Strings.Right(strFolderName, 1) = "\") Then
            ' Removes one trailing backslash before the duplicate check, so "\\srv\share\" and
            ' "\\srv\share" are treated as the same entry. Only a single backslash is removed.
            strFolderName = Mid(strFolderName, 1, Len(strFolderName) - 1)
        End If

        'Check whether the UNC path is valid..
        If (IsValidUNCPath(strFolderName) = False) Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
            Exit Sub
        End If

        'Check whether the folder already exists in the list
        Dim tempVar As Boolean = ListItemPresent(lvwFolders, strFolderName)
        If (tempVar = True) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
            Exit Sub
        End If

        'Check for evaluation period restriction
        'If currently evaluating
        If (mGlob.GB_FullVersion = False) Then
            ' The domain check runs only in the trial version. If no computer name can be taken
            ' from the path, the check is skipped and the folder is added.
            If (GetComputerNameFromUncPath(strFolderName, ComputerName) = True) Then
                If (GetComputerDomainName(ComputerName, Nothing, Nothing, True, _
                    Me.Handle.ToInt32, DomPlusCompName, TotalNoOfComponents, objErrInfo) = True) Then
                    'If currently evaluating
                    'If the searched domain is not in the evaluation domain list, then SHOW error message. Quit the evaluation
                    If (ISEmpty(DomPlusCompName) = False) Then
                        ' A domain outside the evaluation list stops the add.
                        If LookupEvaluationDomainList(DomPlusCompName, NTFSAuditorCommon.mVariables.gvarAppEvaluationDomainList) = False Then
                            'Show the evaluation restriction message
                            ShowAppEvalDomainRestrictionMessage()
                            Exit Sub
                        End If
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
                        Exit Sub
                    End If
                Else
                    ListValue = "An unknown error occurred."

                    ' Element 1 of the error info holds the message shown to the user. Otherwise
                    ' the generic text is shown.
                    If Not IsNothing(objErrInfo) = True Then
                        ListValue = objErrInfo(1)
                        objErrInfo = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & _
                        "The following error occurred while connecting to " & Trim(ComputerName) _
                        & ":" & vbCrLf & ListValue, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
                    Exit Sub
                End If
            End If
        End If

        'Add the name in the listview
        GetComputerNameFromUncPath(strFolderName, ComputerName)
        ' Runs for both trial and full versions, and its result is ignored. If the lookup fails,
        ' the folder is still added with an empty tag.
        GetComputerDomainName(ComputerName, Nothing, Nothing, True, _
            Me.Handle.ToInt32, DomPlusCompName, TotalNoOfComponents, objErrInfo)

        If (ISEmpty(DomPlusCompName) = False) And (ISEmpty(TotalNoOfComponents) = False) Then
            strTemp = String.Empty
            ' Builds the tag "D" & domain & "\" & component count, for example "CORP" and "2" give
            ' "DCORP\2". AddFolderItem passes it as the third argument of Items.Add, the item's
            ' image key.
            strTemp = "D" & DomPlusCompName & "\" & TotalNoOfComponents
            AddFolderItem(lvwFolders, strFolderName, _folderCache, strTemp)
        Else
            AddFolderItem(lvwFolders, strFolderName, _folderCache, "")
        End If

        'Set the item to be selected
        lvwFolders.Items(LCase(strFolderName)).Checked = True
        'Make sure the controls status are changed properly

        UpdateFolderButtonStates()

        ' Cleared only after a successful add, so a rejected path stays in the box for correction.
        txtFolderPath.Text = vbNullString

        If Not (IsNothing(objErrInfo) = True) Then
            objErrInfo = Nothing
        End If

        Exit Sub

cmdAddFolder_Click_Error:
        ' Errors are only logged, with no message to the user. The folder may already be in the
        ' list and collection when this runs.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "cmdAddFolder_Click")
    End Sub

    Private Sub AddFolderItem(ByRef lvwTemp As System.Windows.Forms.ListView, ByRef strFolderPath As String, ByRef objSharesCollection As Collection, ByVal strAccntDomain As String)
        Dim lvwItem As System.Windows.Forms.ListViewItem
        Dim objServerInfo As SharedFolderInfo
        Dim bValue As Boolean
        Dim intSFLevel As Short

        On Error Resume Next

        'Check the collection object and add to a collection..
        If (objSharesCollection Is Nothing) Then Exit Sub

        If (lvwTemp IsNot Nothing) Then
            Err.Clear()

            ' Looking up a missing key returns Nothing, and only then is the folder added.
            ' Err.Clear above keeps earlier errors from being mistaken for this one.
            lvwItem = lvwTemp.Items.Item(strFolderPath)

            If (lvwItem Is Nothing) Then
                lvwItem = lvwTemp.Items.Add(LCase(strFolderPath), strFolderPath, strAccntDomain)

                Err.Clear()

                'Created an object for the class SharedFolderInfo
                objServerInfo = New SharedFolderInfo

                'Store the Shared folder name to the class
                objServerInfo.SharedFolderName = strFolderPath

                'As there is no explicit service file to store the
                'Include SubFolders and the SubFolder level values
                bValue = objServerInfo.IncludeSubFolders
                intSFLevel = objServerInfo.SubFolderLevel

                ' The lower-cased path is the collection key, matching the list view key. A
                ' duplicate key raises an error that On Error Resume Next swallows, after the list
                ' view item was already added.
                objSharesCollection.Add(objServerInfo, LCase(strFolderPath), Nothing, Nothing)

                objServerInfo = Nothing

                If (lvwItem.SubItems.Count > 1) Then
                    ' CStr of a Boolean gives "True" or "False" in this column.
                    lvwItem.SubItems.Item(1).Text = CStr(bValue)
                Else
                    lvwItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(bValue)))
                End If

                ' A sub-folder level of 0 is shown as "All". Any other level is shown as its
                ' number.
                If (intSFLevel = 0) Then
                    If (lvwItem.SubItems.Count > 2) Then
                        lvwItem.SubItems.Item(2).Text = "All"
                    Else
                        lvwItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If (lvwItem.SubItems.Count > 2) Then
                        lvwItem.SubItems.Item(2).Text = CStr(intSFLevel)
                    Else
                        lvwItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(intSFLevel)))
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub UpdateFolderButtonStates()
        ' The folder settings controls are enabled only while at least one folder is listed.
        If (lvwFolders.Items.Count > 0) Then
            cmdEditFolderSettings.Enabled = True
            chkSelectAllFolders.Enabled = True

            chkHideIdenticalPermissions.Enabled = True
            lblHideIdenticalPerm.Enabled = True

        Else
            cmdEditFolderSettings.Enabled = False
            chkSelectAllFolders.Enabled = False

            chkHideIdenticalPermissions.Enabled = False
            lblHideIdenticalPerm.Enabled = False
        End If
    End Sub

    Private Sub ToggleFolderCheckStates()
        ModifyListItemCheckState(lvwFolders, False)
    End Sub
End Class
End Namespace
