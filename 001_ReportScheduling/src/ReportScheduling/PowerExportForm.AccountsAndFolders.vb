' Manages the export form's account and folder lists and keeps them in step with the schedule
' data. Accounts sit in two two-column list views, and removing one also deletes its row for the
' selected report from tblAccountsList. Folders are added from a typed UNC path after validation
' and a domain lookup, or loaded from tblShares for a report. Each folder row in lvwFolders is
' paired with a SharedFolderInfo in the _sharedFolders collection under the same lower-cased path
' key. Folder options are edited through FolderOptionsForm, and the list-view column texts are
' read back as the option values; BackEndDatabase picks the MDB or SQL helper for every database
' step.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon.ADConnectionManager
Imports NTFSAuditorCommon.mGlob


Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Both account lists get the same setup: details view, full-row select, selection kept visible
    ''' when focus leaves, ascending sort by item text, and two columns that split the control's
    ''' current width 60/40. The twips conversion goes there and back, so it cancels out: a
    ''' 500-pixel-wide list gets columns of about 300 and 200 pixels.
    ''' </summary>
    Private Sub InitializeAccountColumns()
        lvwAccountsList.Sort()
        lvwAccountsList.Sorting = SortOrder.Ascending
        lvwAccountsList.HideSelection = False
        lvwAccountsList.Sort()
        lvwAccountsList.LabelEdit = False
        lvwAccountsList.View = View.Details

        lvwAccountsList.FullRowSelect = True
        lvwAccountsList.Columns.Add("Account Name")
        lvwAccountsList.Columns.Add("Account Type")
        lvwAccountsList.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAccountsList.Width) * 0.6)
        lvwAccountsList.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAccountsList.Width) * 0.4)


        lvwSelectedAccounts.Sorting = SortOrder.Ascending
        lvwSelectedAccounts.Sort()
        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False

        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = View.Details
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")
        lvwSelectedAccounts.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6)
        lvwSelectedAccounts.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4)

    End Sub

    ''' <summary>
    ''' Removes by position, so the index must come from this same list view; an index out of range
    ''' throws.
    ''' </summary>
    Private Sub RemoveListItem2(ByRef listView As ListView, ByRef index As Integer)
        listView.Items.RemoveAt(index)

    End Sub


    ''' <summary>
    ''' Grid column 0 becomes both the key and the text of the new item, and column 1 becomes the
    ''' account type sub-item; a cell value of Nothing throws on ToString. An item just made by
    ''' Items.Add holds only one sub-item, so the insert branch is the one that runs for it.
    ''' </summary>
    Private Sub AddAccountItem(ByRef listView As ListView, ByRef row As DataGridViewRow)

        Dim newItem As ListViewItem
        newItem = listView.Items.Add(row.Cells(0).Value.ToString, row.Cells(0).Value.ToString, "")
        If newItem.SubItems.Count > 1 Then
            newItem.SubItems(0).Text = row.Cells(1).Value.ToString
        Else
            newItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, row.Cells(1).Value.ToString))
        End If
    End Sub

    ''' <summary>
    ''' Works like AddAccountItem and also keeps the third grid cell, as a string, in the item's
    ''' Tag.
    ''' </summary>
    Private Sub AddAccountItemWithTag(ByRef listView As ListView, ByRef row As DataGridViewRow)

        Dim newItem As ListViewItem
        newItem = listView.Items.Add(row.Cells(0).Value.ToString, row.Cells(0).Value.ToString, "")
        newItem.Tag = row.Cells(2).Value.ToString
        If newItem.SubItems.Count > 1 Then
            newItem.SubItems(0).Text = row.Cells(1).Value.ToString
        Else
            Dim AuxItem As New ListViewItem.ListViewSubItem
            AuxItem.Text = row.Cells(1).Value.ToString
            newItem.SubItems.Insert(1, AuxItem)
        End If

    End Sub


    ''' <summary>
    ''' Does no loading itself; it only refreshes the enabled state of the remove button.
    ''' </summary>
    Private Sub OnReloadClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddAccntToList.Click

        UpdateRemoveButtonState()

    End Sub


    ''' <summary>
    ''' Only the first selected account is removed. The delete is filtered by the selected report
    ''' node's Name and the account text, so tvwReports must have a selected node whenever an
    ''' account is selected.
    ''' </summary>
    Private Sub OnRemoveAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccntFromList.Click
        If lvwSelectedAccounts.Items.Count > 0 Then

            If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                ' Only the values MDB and SQL delete from the database. Any other value still
                ' removes the list item.
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Zap("tblAccountsList", StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"), "[ReportID] = " & Quotes(tvwReports.SelectedNode.Name) & " And [Account Name] = " & Quotes(lvwSelectedAccounts.SelectedItems(0).Text))
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ZapSQLTable("[" & StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo") & "tblAccountsList]", StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"), "[ReportID] = " & Quotes(tvwReports.SelectedNode.Name) & " And [Account Name] = " & Quotes(lvwSelectedAccounts.SelectedItems(0).Text))
                End If
                ' The list item is removed after the database delete, and for every backend value.
                RemoveListItem2(lvwSelectedAccounts, lvwSelectedAccounts.SelectedItems(0).Index)
                ' Selecting the last remaining item keeps a selection, so the button can be
                ' pressed again at once; an emptied list is left with nothing selected.
                If lvwSelectedAccounts.Items.Count > 0 Then
                    lvwSelectedAccounts.Items.Item(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
            End If
        End If

        UpdateRemoveButtonState()
    End Sub


    ''' <summary>
    ''' Prepares a folder list with path, include-sub-folders and level columns that split the width
    ''' 60/20/20; a 400-pixel list gets 240, 80 and 80. AddFolderListItem and UpdateFolderListItem
    ''' fill these columns as sub-items 1 and 2.
    ''' </summary>
    Private Sub InitializeFolderColumns(ByRef listView As ListView)
        listView.Sorting = System.Windows.Forms.SortOrder.Ascending
        listView.Sort()

        listView.LabelEdit = False
        listView.FullRowSelect = True
        listView.HideSelection = False
        listView.View = System.Windows.Forms.View.Details
        listView.Items.Clear()
        listView.Columns.Add("Folder Path")
        listView.Columns.Add("Include sub-folders")
        listView.Columns.Add("Folder level")
        listView.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(listView.Width) * 0.6)
        listView.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(listView.Width) * 0.2)
        listView.Columns(2).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(listView.Width) * 0.2)
    End Sub

    Private Sub OnAddFolderClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        On Error GoTo errHandler
        Dim folderPath As String = ""
        Dim sComputerName As String = ""
        Dim sDomainName As String = ""
        Dim sFullDomainName As String = ""
        Dim sErrorDescription As String = ""
        Dim ADTotalDomains As Object = Nothing

        folderPath = Trim(txtFolderPath.Text)
        ' Only one trailing backslash is dropped, so "\\srv\share\" becomes "\\srv\share" and
        ' matches an entry typed without it.
        If Strings.Right(folderPath, 1) = "\" Then folderPath = Mid(folderPath, 1, Len(folderPath) - 1)

        If IsValidUNCPath(folderPath) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
            Exit Sub
        Else
            ' Duplicates are rejected before any domain lookup is made.
            If ListItemPresent(lvwFolders, folderPath) Then
                MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
                Exit Sub
            Else

                ' In the limited version, a folder is accepted only when its computer's domain
                ' resolves to a non-empty name. If the lookup fails, the message shows the text in
                ' ADTotalDomains(1) when that object is set, and a generic text otherwise. When no
                ' computer name can be taken from the path, this check is skipped.
                If GB_FullVersion = False Then
                    If GetComputerNameFromUncPath(folderPath, sComputerName) Then
                        If GetComputerDomainName(sComputerName, _
                                                 Nothing, Nothing, True, Me.Handle.ToInt32, sDomainName, sFullDomainName, ADTotalDomains) Then
                            If ISEmpty(sDomainName) Then
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
                                Exit Sub
                            End If
                        Else
                            ' METHOD FAILED
                            sErrorDescription = "An unknown error occurred."
                            If Not IsNothing(ADTotalDomains) Then
                                sErrorDescription = CStr(ADTotalDomains(1))
                                ADTotalDomains = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(sComputerName) & ":" & vbCrLf & sErrorDescription, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Auditor")
                            Exit Sub
                        End If
                    End If
                End If


                ' This lookup runs in every version and supplies the domain stored with the
                ' folder.
                GetComputerNameFromUncPath(folderPath, sComputerName)
                GetComputerDomainName(sComputerName, _
                                      Nothing, Nothing, True, Me.Handle.ToInt32, sDomainName, sFullDomainName, ADTotalDomains)
                ' Both the short and the full name must be non-empty for the short domain name to
                ' be kept; otherwise the folder is stored with an empty domain.
                If Not ISEmpty(sDomainName) And Not ISEmpty(sFullDomainName) Then

                    AddFolderListItem(lvwFolders, folderPath, _sharedFolders, sDomainName)
                Else

                    AddFolderListItem(lvwFolders, folderPath, _sharedFolders, "")
                End If

                ' The key here is the lower-cased path that AddFolderListItem gives to new items.
                ' If no item exists under it, Item returns Nothing, and the error goes to
                ' errHandler, which skips the steps below.
                lvwFolders.Items.Item(LCase(folderPath)).Checked = True
                UpdateFolderControlsEnabled()


                ' The box is cleared only after a successful add, so the typed text stays whenever
                ' a check fails.
                txtFolderPath.Text = vbNullString

                If Not IsNothing(ADTotalDomains) Then ADTotalDomains = Nothing

            End If
        End If

        Exit Sub
' The error is logged with its number and description, and the click ends with no message to the
' user.
errHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdAddFolder_Click")

    End Sub


    ''' <summary>
    ''' Adds a folder row and its SharedFolderInfo together, so the list view and the collection
    ''' stay in step under the same lower-cased key. If the collection is Nothing, nothing is added;
    ''' if an item with the path already exists, both are left untouched.
    ''' </summary>
    Private Sub AddFolderListItem(ByRef listView As ListView, ByRef folderPath As String, ByRef folders As Collection, ByVal domainName As String)


        ' Under Resume Next, a failing step is skipped and the next one runs. For example, a key
        ' already in the collection makes folders.Add fail, yet the sub-items are still filled in.
        On Error Resume Next
        If folders Is Nothing Then Exit Sub

        If listView Is Nothing = False Then
            Dim sSubfolders As Boolean
            Dim lSubFolderLevel As Short


            Err.Clear()
            ' A key lookup returns Nothing when no item has that key, and that sends a new path
            ' down the add branch.
            Dim folderItem As ListViewItem = listView.Items(folderPath)
            If folderItem Is Nothing Then
                folderItem = listView.Items.Add(LCase(folderPath), folderPath, domainName)
                folderItem.Tag = domainName
                Err.Clear()

                Dim OFLFolderInfo As New NTFSAuditorCommon.SharedFolderInfo
                OFLFolderInfo.SharedFolderName = folderPath
                ' The new row shows the defaults of a fresh SharedFolderInfo, not any stored
                ' settings.
                sSubfolders = OFLFolderInfo.IncludeSubFolders
                lSubFolderLevel = OFLFolderInfo.SubFolderLevel


                folders.Add(OFLFolderInfo, LCase(folderPath))
                OFLFolderInfo = Nothing


                If folderItem.SubItems.Count > 1 Then
                    ' With Option Strict Off, the Boolean is written as its text, "True" or
                    ' "False", which OnEditFolderSettingsClick later reads back with CBool.
                    folderItem.SubItems(1).Text = sSubfolders
                Else
                    folderItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, sSubfolders))
                End If

                ' Level 0 is shown as "All"; any other level is shown as its number, so level 3
                ' shows as "3".
                If lSubFolderLevel = 0 Then
                    If folderItem.SubItems.Count > 2 Then
                        folderItem.SubItems(2).Text = "All"
                    Else
                        folderItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                Else
                    If folderItem.SubItems.Count > 2 Then
                        folderItem.SubItems(2).Text = lSubFolderLevel
                    Else
                        folderItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, lSubFolderLevel))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each folder-dependent control is enabled only while lvwFolders holds at least one item, so
    ''' this should run after every add or remove.
    ''' </summary>
    Private Sub UpdateFolderControlsEnabled()
        cmdEditFolderSettings.Enabled = lvwFolders.Items.Count > 0
        chkSelectAllFolders.Enabled = lvwFolders.Items.Count > 0
        chkHideIdenticalPermissions.Enabled = lvwFolders.Items.Count > 0
        lblHideIdenticalPerm.Enabled = lvwFolders.Items.Count > 0
        chkIncludeMembership.Enabled = lvwFolders.Items.Count > 0
        chkIncludeSid.Enabled = lvwFolders.Items.Count > 0
        cmdRemove.Enabled = lvwFolders.Items.Count > 0
    End Sub

    Private Sub UncheckAllFolders()

        ModifyListItemCheckState(lvwFolders, False)
    End Sub


    ''' <summary>
    ''' Rebuilds the settings of the first selected folder from its column texts. Those texts must
    ''' keep the forms written by AddFolderListItem and UpdateFolderListItem: "True" or "False" in
    ''' column 1, and "All", "Not Applicable" or a Short number in column 2. Any other text makes
    ''' CBool or CShort throw, and this method has no handler.
    ''' </summary>
    Private Sub OnEditFolderSettingsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolderSettings.Click
        If lvwFolders.SelectedItems.Count > 0 Then
            Dim iSharedFolderInfo As New NTFSAuditorCommon.SharedFolderInfo
            iSharedFolderInfo.SharedFolderName = lvwFolders.SelectedItems(0).Text
            iSharedFolderInfo.IncludeSubFolders = CBool(lvwFolders.SelectedItems(0).SubItems(1).Text)
            ' Both "All" and "Not Applicable" read back as level 0, so the level alone cannot tell
            ' them apart.
            If lvwFolders.SelectedItems(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems(0).SubItems(2).Text = "Not Applicable" Then
                iSharedFolderInfo.SubFolderLevel = 0
            ElseIf Not IsNothing(Trim(lvwFolders.SelectedItems(0).SubItems(2).Text)) Then
                iSharedFolderInfo.SubFolderLevel = CShort(lvwFolders.SelectedItems(0).SubItems(2).Text)
            End If
            ' The shared collection and lvwFolders are passed to the dialog by reference, together
            ' with the folder's values.
            iSharedFolderInfo.SharedFoldersListCollection = _sharedFolders
            iSharedFolderInfo.SourceSharedFoldersListview = lvwFolders


            FolderOptionsForm.gSharedFolderInfo = iSharedFolderInfo
            ' ShowDialog blocks until the dialog closes, so the references are released only after
            ' that.
            FolderOptionsForm.ShowDialog()
            FolderOptionsForm = Nothing
            iSharedFolderInfo = Nothing
            Exit Sub
        End If
        ' This line is reached only when no folder is selected, because the branch above exits.
        MessageBox.Show("Select a folder in the list", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Writes new folder options to the row's columns and to the SharedFolderInfo stored under the
    ''' lower-cased path, keeping the two in step. The path must already be in the collection,
    ''' because a missing key raises an error that this method does not handle.
    ''' </summary>
    Private Sub UpdateFolderListItem(ByRef item As ListViewItem, ByRef folderPath As String, ByRef includeSubFolders As Boolean, ByRef subFolderLevel As Short, ByRef folders As Collection)

        If item Is Nothing = False Then
            Dim iSharedFolderInfo As NTFSAuditorCommon.SharedFolderInfo
            iSharedFolderInfo = folders.Item(LCase(folderPath))

            If item.SubItems.Count > 1 Then
                item.SubItems(1).Text = includeSubFolders
            Else
                item.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, includeSubFolders))
            End If


            ' With sub-folders included, a positive level is shown as its number and 0 as "All":
            ' level 2 shows "2" and stores 2. A negative level changes neither column 2 nor the
            ' stored level.
            If includeSubFolders Then
                If subFolderLevel > 0 Then
                    If item.SubItems.Count > 2 Then
                        item.SubItems(2).Text = subFolderLevel
                    Else
                        item.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, subFolderLevel))
                    End If
                    iSharedFolderInfo.SubFolderLevel = subFolderLevel
                ElseIf CInt(subFolderLevel) = 0 Then
                    If item.SubItems.Count > 2 Then
                        item.SubItems(2).Text = "All"
                    Else
                        item.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If
                    iSharedFolderInfo.SubFolderLevel = 0
                End If
            Else
                ' When sub-folders are excluded, the column shows "Not Applicable" and the stored
                ' level keeps its previous value.
                If Not includeSubFolders Then
                    If item.SubItems.Count > 2 Then
                        item.SubItems(2).Text = "Not Applicable"
                    Else
                        item.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                    End If
                End If
            End If

            ' The include flag is stored in every case, after the level branches.
            iSharedFolderInfo.IncludeSubFolders = includeSubFolders
        End If

    End Sub


    ''' <summary>
    ''' Reads the hosts saved for a report's share enumeration, resolves the domain user info for
    ''' each host, and passes the whole list to the enumerator.
    ''' </summary>
    Private Sub LoadAccountsForReport(ByRef reportName As String)
        Dim i As Short
        Dim vAuxVariant As String
        Dim bRecordsetLoaded As Boolean = False
        Dim tempArray() As String = Nothing
        Dim vtempConnection As Object = Nothing
        Dim vtempRecordset As Object = Nothing
        Dim colCollection As New List(Of NTFSAuditorCommon.DomainUserNameandPasswordInfo)
        Dim iNodeRecordset As Boolean
        Dim iRecordsetLoaded As Boolean = False
        Dim sTableResName As String = String.Empty

        ' MDB and SQL use different open helpers. For any other backend value, nothing is opened
        ' and the enumerator still runs with an empty list.
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            vtempConnection = CreateObject("ADODB.Connection")
            bRecordsetLoaded = OpenConnection(vtempConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bRecordsetLoaded = OpenDBConnectionEx(vtempConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            sTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        Dim iEnumerator As New NTFSAuditorManager.Enumerator
        If bRecordsetLoaded Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                vtempRecordset = CreateObject("ADODB.Recordset")
                ' A client cursor gives a real RecordCount, which sizes tempArray below. A
                ' server-side forward-only cursor can report -1.
                vtempRecordset.CursorLocation = NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient
                iRecordsetLoaded = OpenRecordSet(vtempRecordset, "Select * from [tblHostsListForObjectEnum] where [Report Name] = " & Quotes((reportName)) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-Shares"), vtempConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                iRecordsetLoaded = OpenRecordsetEx_WithLocation(vtempConnection, vtempRecordset, "Select * from [" & sTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes((reportName)) & " And [Enum Object Type] = " & Quotes("Reports-Enumeration-Shares"), NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
            End If
            ' iNodeRecordset records whether the result is empty. An empty result skips the
            ' enumerator call at the end, while a failed open leaves the flag False, so the call
            ' still happens with an empty list.
            If iRecordsetLoaded Then
                iNodeRecordset = vtempRecordset.EOF
                If iNodeRecordset = False Then
                    ' The data handler is pointed at the enumeration tab, and its tables are
                    ' checked, only when there are rows to process.
                    StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    iEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
                    If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' The array gets one slot per record, which is why the client cursor is needed
                    ' for a usable count. i starts at -1, so the first record lands in slot 0.
                    ReDim tempArray(vtempRecordset.recordcount - 1)
                End If
                i = -1


                Dim sServerName As String
                Dim sHostNameDomainName As String
                Dim iDomainUserInfo As NTFSAuditorCommon.DomainUserNameandPasswordInfo


                While Not vtempRecordset.EOF
                    sServerName = String.Empty
                    vAuxVariant = vtempRecordset("Host Name").Value
                    sServerName = vAuxVariant

                    ' A stored host name of the form "DOMAIN\host" is split at the first
                    ' backslash: "CORP\fs01" gives "fs01" as the host to resolve and "CORP" as its
                    ' domain, while "fs01" alone gives an empty domain.
                    If InStr(vAuxVariant, "\") <> 0 Then
                        vAuxVariant = Mid(vAuxVariant, InStr(vAuxVariant, "\") + 1)
                    End If
                    i = i + 1
                    tempArray(i) = vAuxVariant
                    sHostNameDomainName = String.Empty
                    If InStr(sServerName, "\") <> 0 Then
                        sHostNameDomainName = Mid(sServerName, 1, InStr(sServerName, "\") - 1)
                    End If

                    iDomainUserInfo = New NTFSAuditorCommon.DomainUserNameandPasswordInfo
                    iDomainUserInfo = GetComputerDomainNameUserNamePasswordList(vAuxVariant, Me.Handle.ToInt32, sHostNameDomainName)
                    colCollection.Add(iDomainUserInfo)

                    vtempRecordset.MoveNext()


                End While

                ' The recordset and the connection are closed with the helpers that match the
                ' backend that opened them.
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(vtempRecordset, True)
                Else
                    CloseRecordsetEx(vtempRecordset)
                End If
            End If
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(vtempConnection)
            Else
                CloseDBConnectionEx(vtempConnection)
            End If

        End If

        ' The enumerator receives the collected list after the connection has been closed.
        If iNodeRecordset = False Then
            iEnumerator.CollectFolderWithDictionary(colCollection, False)
        End If

        iEnumerator = Nothing
        tempArray = Nothing
    End Sub

    ''' <summary>
    ''' Fills the folder list with the shares recorded in tblShares for the servers of a report, as
    ''' returned by BuildHostListForReport. An empty server list loads nothing.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef listView As ListView, ByRef reportName As String, ByRef databaseName As String, ByRef folders As Collection, ByVal tablePrefix As String)

        On Error Resume Next
        Dim sFolderNames As String
        Dim iConnection As Object = Nothing
        Dim iRecordset As Object = Nothing
        Dim bOpenSuccess As Boolean = False
        Dim bRecordsetLoaded As Boolean = False


        sFolderNames = BuildHostListForReport(reportName)
        If Not ISEmpty(sFolderNames) Then


            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                iConnection = CreateObject("ADODB.Connection")
                bOpenSuccess = OpenConnection(iConnection, databaseName)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bOpenSuccess = OpenDBConnectionEx(iConnection, databaseName)
            End If
            If bOpenSuccess Then
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    iRecordset = CreateObject("ADODB.Recordset")
                    ' The host list string goes straight after IN, so it must already be a
                    ' complete parenthesised list for the query to parse.
                    bRecordsetLoaded = OpenRecordSet(iRecordset, "Select * from [tblShares] where [ServerName] in " & sFolderNames, iConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bRecordsetLoaded = OpenRecordsetEx(iConnection, iRecordset, "Select * from [" & tablePrefix & "tblShares] where [ServerName] in " & sFolderNames)
                End If
                If bRecordsetLoaded Then
                    While Not iRecordset.EOF


                        ' Paths are lower-cased before they are added, so rows loaded here display
                        ' in lower case, unlike typed folders, which keep their case. Under Resume
                        ' Next, a bad row is skipped and the loop goes on.
                        AddFolderListItem(lvwFolders, LCase(iRecordset("Share Path").Value), folders, iRecordset("DomainName").value)
                        iRecordset.MoveNext()
                    End While
                    If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(iRecordset, True)
                    Else
                        CloseRecordsetEx(iRecordset)
                    End If
                End If
                If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(iConnection)
                Else
                    CloseDBConnectionEx(iConnection)
                End If
            End If
        End If
        ' Selecting the first item gives the edit button a folder to work on. This also runs when
        ' nothing was loaded, as long as the list already had items.
        If lvwFolders.Items.Count > 0 Then
            lvwFolders.Items.Item(0).Selected = True
        End If
    End Sub


End Class
End Namespace
