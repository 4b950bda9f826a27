' Drives a multi-step report wizard. ToggleFrames shows the frames for the current step
' (_currentStep) and for the report range it reads from the selected tree node. It loads or
' enumerates the data that page needs, and when the Cancel button's caption is "&Finish" it saves
' the selections and builds the report instead. The caption is the switch between those two paths,
' and it is set to "&Finish" only once _currentStep reaches _lastStep. While _pendingInit is set,
' the step-2 and step-3 setup runs again. The counters _checkedNodeCount and _checkedDomainCount
' are filled here and feed the enabling of the Cancel/Next button. The small event handlers keep
' the text boxes and buttons consistent with what the user has entered.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSAuditorCommon
Imports NTFSAuditorManager

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The report ID comes from the selected node's name with "Report" removed, so "Report215"
    ''' becomes 215. IDs below 100 use criteria pages, 101–199 use an account tree, and 201–299 are
    ''' permission reports. Within the permission reports, IDs above 220 go through server and
    ''' account selection, and 201–220 go through share and folder selection.
    ''' </summary>
    Public Sub ToggleFrames()
        Dim reportId, answer As Short
        Dim optionIndex As Short
        Dim reportsObject As Object
        Dim computerName As String = ""
        Dim enumeratorDb As String = ""
        Dim selectedOption As String = ""

        enumeratorDb = "" 'initialize..

        ' The info and action labels are hidden only on the generating pass, when cmdCancel acts
        ' as Finish.
        lblInfo.Visible = IIf(cmdCancel.Text = "&Finish", False, True)
        lblAction.Visible = IIf(cmdCancel.Text = "&Finish", False, True)

        If FraDescription.Visible = True Then FraDescription.Visible = False

        UpdateActionLabel()

        ' CShort throws if the remaining text is not numeric, and this runs before any of the
        ' branches below.
        reportId = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))

        ' The memory warning applies only to file-level permission reports at Finish, and only
        ' while the hide-identical default is still in force. Once the user accepts it, the
        ' default flag is cleared so the question is not asked again.
        If (reportId > 200 And reportId < 300) And cmdCancel.Text = "&Finish" And Me._objectType = ReportConstants.ObjectType.ObjectTypeFiles And Me._hideIdenticalDefault = True Then
            If chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then
                answer = CShort(MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbNewLine & vbNewLine & "Do you wish to proceed?", CInt(MsgBoxStyle.Question) + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Auditor"))
                ' Answering No leaves before any frame is hidden or anything is saved, so the
                ' wizard stays on its last page.
                If answer = MsgBoxResult.No Then
                    Exit Sub
                Else
                    Me._hideIdenticalDefault = False
                End If
            End If
        End If

        If cmdCancel.Text = "&Finish" Then
            ' Pins the step to the last page so a later call still treats the form as finished.
            _currentStep = _lastStep
            lblStatus.Text = "Generating report '" & tvwInput.SelectedNode.Text & "'." & vbNewLine & "This may take several minutes to complete. Please wait..."
            ' Stacks the status box under the label and the folder-name box under the status box,
            ' with pixel gaps of 20 and 7.
            txtStatus.Top = lblStatus.Top + lblStatus.Height + 20
            txtCurrentlyProcessedFolderName.Top = txtStatus.Top + txtStatus.Height + 7
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""

            reportId = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))

            ' Suspends repainting while many frames change visibility at once. The matching
            ' LockWindowUpdate(0) below releases it, and skipping that call would leave the window
            ' frozen.
            LockWindowUpdate(Me.Handle.ToInt32())
            frStatus.Visible = True
            frGroupsList.Visible = False
            ' All navigation buttons are disabled while the report is generated, so no second run
            ' can start mid-way.
            cmdOK.Enabled = False : cmdClose.Enabled = False : cmdCancel.Enabled = False
            frCriteria.Visible = False
            frServer.Visible = False
            frSettings.Visible = False
            FraDescription.Visible = False
            frFolders.Visible = False
            frSelectAccounts.Visible = False

            cmdExport.Visible = False : cmdPreview.Visible = False : cmdRefresh.Visible = False
            LockWindowUpdate(0)

            reportId = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))

            If reportId > 200 And reportId < 300 Then
                'save selected accounts for folders
                If reportId > 220 Then
                    If Not tvwSelected.Nodes.Item("dc").FirstNode Is Nothing Then
                        computerName = tvwSelected.Nodes.Item("dc").FirstNode.Text
                        If InStr(computerName, "\") <> 0 Then
                            computerName = Mid(computerName, InStr(computerName, "\") + 1)
                        End If
                        SaveAccountsList(lvwSelectedAccounts, "", tvwInput.SelectedNode.Name, computerName, GObj_DataHandler.DbName("Reports"), "")
                    End If
                End If
                ' Checked folders and the hide-identical choice are stored under the report's node
                ' name before PrepareFolderPermissionsReport runs, so that call runs after them.
                SaveCheckedFoldersToTable(lvwFolders, tvwInput.SelectedNode.Name, _folderItems, GObj_DataHandler.DbName("Reports"))
                SaveFolderPermBuiltinReportLevelOptions(GObj_DataHandler.DbName("Reports"), tvwInput.SelectedNode.Name, (chkHideIdenticalPermissions.CheckState = CheckState.Checked), "", False, False)
                PrepareFolderPermissionsReport(tvwInput.SelectedNode.Name, lvwFolders)
            Else
                ' For reports outside 201–299 the status boxes are hidden, since only the
                ' folder-permission path reports per-folder progress.
                txtStatus.Visible = False
                txtCurrentlyProcessedFolderName.Visible = False
                selectedOption = GetOption()
                ' Only with the "Selected" option are the unscheduled rows (null TaskName) in
                ' tblReportConfig deleted and the current choices written again. Other options go
                ' straight to GetTreeElements.
                If selectedOption = "Selected" Then
                    Zap("tblReportConfig", GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                    SaveReportEntries(tvwInput.SelectedNode.Name, (reportId < 300), Nothing)
                End If
                GetTreeElements()
            End If

            ' Centres lblText horizontally within FraDescription and places it 200 twips below the
            ' frame's top, converting between pixels and twips.
            lblText.Top = TwipsToPixelsY(PixelsToTwipsY(FraDescription.Top) + 200)
            lblText.Left = TwipsToPixelsX((PixelsToTwipsX(FraDescription.Width) - PixelsToTwipsX(lblText.Width)) / 2)
            frStatus.Visible = False
            ' An empty ResultGrid shows the description frame instead of the settings. Export,
            ' Preview and Refresh are then visible but disabled.
            If Me.ResultGrid.RowCount >= 1 Then
                frSettings.Visible = True
            Else
                FraDescription.Visible = True
            End If
            cmdExport.Visible = True : cmdPreview.Visible = True : cmdRefresh.Visible = True
            cmdExport.Enabled = IIf(Me.ResultGrid.RowCount >= 1, True, False)
            cmdPreview.Enabled = IIf(Me.ResultGrid.RowCount >= 1, True, False)
            cmdRefresh.Enabled = IIf(Me.ResultGrid.RowCount >= 1, True, False)
            cmdOK.Enabled = True : cmdClose.Enabled = True
            ' Resets the subfolder flag after each generation, so the next run does not inherit
            ' it.
            Me._collectSubFolders = False
        Else
            cmdExport.Visible = False : cmdPreview.Visible = False : cmdRefresh.Visible = False
            ' A blank node name would make CShort fail, so the ID is parsed only when a name
            ' exists. Otherwise the earlier value is kept.
            If Not (tvwInput.SelectedNode.Name = "") Then
                reportId = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
            End If
            ' Step 1 shows only the report-category tree. Next stays disabled here until something
            ' else enables it.
            If _currentStep = 1 Then
                frInput.Visible = True 'report categories
                frServer.Visible = False
                frUserListServerSelection.Visible = False
                frSelectAccounts.Visible = False
                frShareListServerSelection.Visible = False
                frFolders.Visible = False
                frGroupsList.Visible = False
                frCriteria.Visible = False
                frSettings.Visible = False
                frStatus.Visible = False
                cmdOK.Enabled = False
            ElseIf _currentStep = 2 Then
                ' Defaults the title to the report's node text, but only if the user has not typed
                ' one.
                If Len(Trim(txtTitle.Text)) = 0 Then txtTitle.Text = tvwInput.SelectedNode.Text
                ' These three fields are cleared here because the non-permission branch below
                ' reuses them as text fragments for lblReportTip.
                _reportTitle = ""
                _reportFileName = ""
                _reportDomain = ""
                If reportId > 200 And reportId < 300 Then
                    ' Server trees are refilled when empty, or when _pendingInit asks for a fresh
                    ' start on a newly chosen report. The user-list server tree is needed only for
                    ' account-based reports (above 220).
                    If (reportId > 220) AndAlso ((tvwUserListServers.Nodes.Count = 0) Or ((tvwUserListServers.Nodes.Count <> 0) And _pendingInit)) Then
                        Call FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
                    End If

                    If ((tvwSharedFolderListServers.Nodes.Count = 0)) Or ((tvwSharedFolderListServers.Nodes.Count <> 0) And _pendingInit) Then
                        Call FillTreeWithDomains(tvwSharedFolderListServers, False, False, "computers", False)
                    End If
                    If _pendingInit Then
                        Me._objectType = GetPermReportObjectTypeForID(tvwInput.SelectedNode.Name)
                        ' A new permission report always starts with identical-permission items
                        ' hidden. Its checkbox caption names folders or files, matching the object
                        ' type looked up for the report.
                        Me.chkHideIdenticalPermissions.CheckState = CheckState.Checked
                        Me._hideIdenticalDefault = True
                        If Me._objectType = ReportConstants.ObjectType.ObjectTypeFolders Then
                            Me.chkHideIdenticalPermissions.Text = "&Do not display folders that have the same permissions as the parent folder"
                        ElseIf Me._objectType = ReportConstants.ObjectType.ObjectTypeFiles Then
                            Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
                        End If

                        If _folderItems Is Nothing Then
                            _folderItems = New Collection
                        End If
                        PopulateServerTree(tvwSelected)
                        ConfigureFolderListView(lvwFolders)
                        lvwAccountsList.Items.Clear()
                        lvwSelectedAccounts.Items.Clear()
                        chkUser.CheckState = System.Windows.Forms.CheckState.Checked
                        chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked
                        chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked

                        'if global server database file does not exist then create them
                        Const SearchAttributes As Short = CShort(FileAttribute.ReadOnly) + CShort(FileAttribute.Hidden) + CShort(FileAttribute.System)

                        enumeratorDb = GObj_DataHandler.DbName("Enumerator")

                        If Len(Dir(enumeratorDb, SearchAttributes)) = 0 Then
                            ' How the missing Enumerator database is created depends on the
                            ' configured back end. For a back end other than Access/MSDE or SQL
                            ' Server, nothing is created.
                            If ADConnectionManager.BackEndDatabase = enumBackEndDatabase.AccessDBorMSDE Then
                                'create back end database using DAO
                                GObj_DataHandler.CheckDb("Enumerator")
                            ElseIf ADConnectionManager.BackEndDatabase = enumBackEndDatabase.SQLServer Then
                                'create back end database using ADO methods
                                GObj_DataHandler.CheckSQLDBTables("Enumerator")
                            End If
                        End If
                    End If
                Else
                    ' Switching to a non-permission report discards any folder selections left
                    ' over from a permission report.
                    If Not _folderItems Is Nothing Then
                        ClearFolderItems(_folderItems)
                    End If

                    lvwFolders.Items.Clear()

                    ' The domain tree is filled with domains only when the report is domain-only.
                    ' The tip then reads "...for a specific domain by selecting the Select Domain
                    ' option.". Otherwise the "/server" fragments and the extra server sentence
                    ' are inserted.
                    If (tvwDomServers.Nodes.Count = 0) Or ((tvwDomServers.Nodes.Count <> 0) And _pendingInit) Then
                        reportsObject = New NTFSAuditorManager.Reports()
                        Me._isOnlyDomainReport = reportsObject.IsOnlyDomainReport(tvwInput.SelectedNode.Name)
                        Call FillTreeWithDomains(tvwDomServers, _isOnlyDomainReport, False, "unchecked", False)
                        If _isOnlyDomainReport = True Then
                            optDomServers1.Text = "&Select Domain"
                        Else
                            optDomServers1.Text = "&Select Domain/Server"
                            _reportTitle = "/server"
                            _reportFileName = "/Server"
                            _reportDomain = " This report can also be generated specifically for a single server by selecting the Server option."

                        End If
                        lblReportTip.Text = "You can either generate the report across domains by selecting All Domains or for a specific domain" & _reportTitle & " by selecting the Select Domain" & _reportFileName & " option." & _reportDomain
                        optDomServers0.Checked = True
                        reportsObject = Nothing
                        SetServerOptionVisible(_isOnlyDomainReport)
                        ' Works out which option button is checked and runs its handler directly,
                        ' so the dependent controls match the option selected above.
                        If optDomServers0.Checked Then
                            optionIndex = 0
                        ElseIf optDomServers1.Checked Then
                            optionIndex = 1
                        ElseIf optDomServers2.Checked Then
                            optionIndex = 2
                        End If
                        If optionIndex = 0 Then HandleServerOptionChecked(optDomServers0, New System.EventArgs())
                        If optionIndex = 1 Then HandleServerOptionChecked(optDomServers1, New System.EventArgs())
                        If optionIndex = 2 Then HandleServerOptionChecked(optDomServers2, New System.EventArgs())
                        ' Resets the checked-item counter after the domain tree is refilled.
                        _checkedItemCount = 0
                    End If
                End If
                frInput.Visible = False
                If reportId > 200 And reportId < 300 Then
                    ' For account reports, Next depends on servers having been added under the
                    ' "dc" node. For share reports, it depends on shares under the "shares" node.
                    If reportId > 220 Then
                        cmdCancel.Enabled = IIf(tvwSelected.Nodes.Item("dc").GetNodeCount(False) > 0, True, False)
                        frUserListServerSelection.Visible = True
                        frShareListServerSelection.Visible = False
                    Else
                        cmdCancel.Enabled = IIf(tvwSelected.Nodes.Item("shares").GetNodeCount(False) > 0, True, False)
                        frShareListServerSelection.Visible = True
                        frUserListServerSelection.Visible = False
                    End If
                Else
                    frServer.Visible = True
                End If
                frFolders.Visible = False
                frSelectAccounts.Visible = False
                frGroupsList.Visible = False
                frCriteria.Visible = False
                frSettings.Visible = False
                frStatus.Visible = False
                ' When step 2 is the final page, later steps will not run, so _pendingInit is
                ' cleared here and the button becomes Finish.
                If _currentStep = _lastStep Then
                    _pendingInit = False
                    cmdCancel.Text = "&Finish"
                End If
            ElseIf _currentStep = 3 Then
                If Not (tvwInput.SelectedNode.Name = "") Then
                    reportId = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
                End If
                If _pendingInit Then
                    ' Criteria load for every ID below 200, so 101–199 reports load both criteria
                    ' and accounts. Both loads happen only while _pendingInit is set.
                    If reportId < 200 Then
                        LoadCriteria()
                    End If
                    If reportId > 100 And reportId < 200 Then
                        LoadAccounts()
                        cmdRemove.Enabled = False
                    End If
                End If

                If reportId > 200 And reportId < 300 Then
                    'determine selected computer's name

                    If reportId > 220 Then
                        If Not tvwSelected.Nodes.Item("dc").FirstNode Is Nothing Then
                            computerName = tvwSelected.Nodes.Item("dc").FirstNode.Text
                            ' The computer name loses either its "DOMAIN\" prefix or, with no
                            ' backslash, its first character. For example, "CORP\FS01" becomes
                            ' "FS01" and "\FS01" becomes "FS01". This differs from the Finish
                            ' path, which keeps a name with no backslash unchanged.
                            If InStr(computerName, "\") <> 0 Then
                                computerName = Mid(computerName, InStr(computerName, "\") + 1)
                            Else
                                computerName = Mid(computerName, 2)
                            End If
                        End If
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                        ' User/group enumeration runs only when selected servers are not yet
                        ' recorded in the Enumerator database. Running it clears the chosen
                        ' accounts first, since they may no longer match. An empty "dc" node skips
                        ' enumeration.
                        If HasUnrecordedNodes(tvwSelected.Nodes.Item("dc"), "Reports-Enumeration-UserGroups", GObj_DataHandler.DbName("Enumerator")) Then
                            If tvwSelected.Nodes.Item("dc").FirstNode Is Nothing Then

                            Else
                                lvwSelectedAccounts.Items.Clear()
                                EnumerateUserGroups()
                            End If
                        End If
                        ' The account list is rebuilt from the Enumerator database for the chosen
                        ' computer, whether or not enumeration ran.
                        BuildAccountTypeFilter(lvwAccountsList, computerName, GObj_DataHandler.DbName("Enumerator"))
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        If lvwSelectedAccounts.Items.Count > 0 Then
                            cmdCancel.Enabled = True
                        Else
                            cmdCancel.Enabled = False
                        End If
                    Else
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                        ' Shares are enumerated only for servers not yet recorded. The folder list
                        ' is then loaded from the database, and Next is enabled only if a shared
                        ' folder is checked.
                        If HasUnrecordedNodes(tvwSelected.Nodes.Item("shares"), "Reports-Enumeration-Shares", GObj_DataHandler.DbName("Enumerator")) Then
                            EnumerateShares()
                        End If
                        LoadShareFolders(lvwFolders, GObj_DataHandler.DbName("Enumerator"), _folderItems)
                        UpdateFolderButtons()
                        cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    End If
                End If
                ' Cleared after step 3 so that returning to this page keeps the user's choices
                ' instead of reloading them.
                _pendingInit = False
                frServer.Visible = False
                frUserListServerSelection.Visible = False
                frShareListServerSelection.Visible = False
                frSettings.Visible = False
                frStatus.Visible = False
                ' Picks the step-3 page by ID range and recomputes the checked counts behind Next,
                ' so the button reflects selections already made.
                If reportId < 100 Then
                    frCriteria.Visible = True
                    CountCriteria1Checked()
                    CountCheckedNodes(tvwCriteria2)
                    UpdateCancelState()
                ElseIf reportId > 100 And reportId < 200 Then
                    frCriteria.Visible = False
                    frGroupsList.Visible = True
                    CountCheckedNodes(tvwAccounts)
                    ' Next needs at least one checked top-level node in the accounts tree.
                    cmdCancel.Enabled = IIf(_checkedNodeCount > 0, True, False)
                ElseIf reportId > 220 Then
                    frSelectAccounts.Visible = True
                    frFolders.Visible = False
                Else
                    frFolders.Visible = True
                    frSelectAccounts.Visible = False
                End If
            ElseIf _currentStep = 4 Then
                frInput.Visible = False
                frServer.Visible = False
                frGroupsList.Visible = False
                frUserListServerSelection.Visible = False
                frSelectAccounts.Visible = False
                frFolders.Visible = False
                frStatus.Visible = False
                frSettings.Visible = False
                ' Step 4 is the criteria page for non-permission reports. Account-based permission
                ' reports use it for share selection instead. Reports 201–220 get no new frame
                ' here.
                If Not (reportId > 200 And reportId < 300) Then
                    frCriteria.Visible = True
                    CountCriteria1Checked()
                    UpdateCancelState()
                ElseIf reportId > 220 Then
                    cmdCancel.Enabled = IIf(tvwSelected.Nodes.Item("shares").GetNodeCount(False) > 0, True, False)
                    frShareListServerSelection.Visible = True
                End If

            ElseIf _currentStep = 5 Then
                ' Step 5 exists only for account-based permission reports. It repeats the share
                ' enumeration and folder loading used by share reports at step 3.
                If reportId > 200 And reportId < 300 Then
                    If reportId > 220 Then
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                        If HasUnrecordedNodes(tvwSelected.Nodes.Item("shares"), "Reports-Enumeration-Shares", GObj_DataHandler.DbName("Enumerator")) Then
                            EnumerateShares()
                        End If
                        LoadShareFolders(lvwFolders, GObj_DataHandler.DbName("Enumerator"), _folderItems)
                        UpdateFolderButtons()
                        cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        frInput.Visible = False
                        frServer.Visible = False
                        frUserListServerSelection.Visible = False
                        frShareListServerSelection.Visible = False
                        frSelectAccounts.Visible = False
                        frStatus.Visible = False
                        frSettings.Visible = False
                        frFolders.Visible = True
                    End If
                End If
            End If
            ' Any step that reaches _lastStep turns the button into Finish, so the next call takes
            ' the generation path.
            If _currentStep = _lastStep Then 'last page
                cmdCancel.Text = "&Finish"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects all existing text when the box gains focus, so typing replaces it.
    ''' </summary>
    Private Sub SelectAccountNameText(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAcctName.Enter
        txtAcctName.SelectionStart = 0
        txtAcctName.SelectionLength = Len(txtAcctName.Text)
    End Sub

    Private Sub SelectDomainNameText(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDomName.Enter
        txtDomName.SelectionStart = 0
        txtDomName.SelectionLength = Len(txtDomName.Text)
    End Sub

    ''' <summary>
    ''' Converts each typed character to upper case. A character code of 0 marks the keystroke as
    ''' handled, so nothing is inserted.
    ''' </summary>
    Private Sub UpperCaseKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDomName.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = CShort(Asc(UCase(Chr(CInt(KeyAscii)))))
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub FolderPathChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        ' Adding a folder is possible only once the path contains something other than spaces.
        cmdAddFolder.Enabled = IIf(Len(Trim(txtFolderPath.Text)) = 0, False, True)
    End Sub

    Private Sub FolderPathKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Pressing Enter (code 13) adds the folder as if the Add button had been clicked. The
        ' character is then passed on unchanged.
        If KeyAscii = 13 Then
            Me.AddFolder(cmdAddFolder, New System.EventArgs())
        End If
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub ServerNameChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServerName.TextChanged
        ' For the single-server option, Next stays disabled until a non-blank server name is
        ' entered.
        cmdCancel.Enabled = IIf(Len(Trim(txtServerName.Text)) = 0, False, True)
    End Sub

    ''' <summary>
    ''' Domain-only reports hide the server option and its name box, so the report cannot be aimed
    ''' at a single server.
    ''' </summary>
    Private Sub SetServerOptionVisible(ByRef hideServerOption As Boolean)
        optDomServers2.Visible = Not hideServerOption
        txtServerName.Visible = Not hideServerOption
    End Sub

    ''' <summary>
    ''' Counts only the top-level checked nodes of tvwCriteria1 into _checkedDomainCount, which
    ''' other code reads when deciding whether Next is allowed.
    ''' </summary>
    Private Sub CountCriteria1Checked()
        Dim index As Short
        _checkedDomainCount = 0
        With tvwCriteria1
            For index = 0 To .Nodes.Count - 1
                If .Nodes(index).Checked = True Then _checkedDomainCount = _checkedDomainCount + 1
            Next
        End With
    End Sub

    ''' <summary>
    ''' Counts only top-level checked nodes, not children, and stores the total in the shared
    ''' _checkedNodeCount, replacing any earlier total.
    ''' </summary>
    Private Sub CountCheckedNodes(ByRef tree As System.Windows.Forms.TreeView)
        Dim index As Short
        _checkedNodeCount = 0
        With tree
            For index = 0 To .Nodes.Count - 1
                If .Nodes(index).Checked = True Then _checkedNodeCount = _checkedNodeCount + 1
            Next
        End With
    End Sub

    ''' <summary>
    ''' Shows or hides the second criteria frame and its tree together, so the frame never shows
    ''' without its tree.
    ''' </summary>
    Private Sub SetCriteria2Visible(ByVal visible As Boolean)
        frCriteria2.Visible = visible
        tvwCriteria2.Visible = visible
    End Sub

End Class
End Namespace
