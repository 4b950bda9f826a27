Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grid that the wizard sizes to a single column in InitializeWizard.
    ''' </summary>
    Public WithEvents ResultGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ResultTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn

    Private WithEvents mobjProcessingDialog As ProcessingDialog

    ''' <summary>
    ''' Backed by _currentFolder. ExportReport and PreviewReport set it to the trimmed txtTitle text
    ''' just before they call ShowReportViewer.
    ''' </summary>
    Public Property ReportHeaderName() As String
        Get
            Return _currentFolder
        End Get
        Set(ByVal value As String)
            _currentFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _currentAccount. Its value is passed as the second argument of ShowReportViewer by
    ''' both ExportReport and PreviewReport.
    ''' </summary>
    Public Property ReportViewerSQLQuery() As String
        Get
            Return _currentAccount
        End Get
        Set(ByVal value As String)
            _currentAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _currentShare. Its value is passed as the third argument of ShowReportViewer.
    ''' </summary>
    Public Property ReportDBName() As String
        Get
            Return _currentShare
        End Get
        Set(ByVal value As String)
            _currentShare = value
        End Set
    End Property

    Private Sub PopulateServerTree(ByRef SourceTree As System.Windows.Forms.TreeView)
        ' Rebuilds the tree with two root nodes whose key and text are both "shares" and "dc".
        ' AddAccountsFromDomain later looks up Nodes("dc") by that key, so the key must stay
        ' unchanged.
        SourceTree.Nodes.Clear()
        SourceTree.Nodes.Add("shares", "shares")
        SourceTree.Nodes.Add("dc", "dc")
    End Sub

    Private Sub UpdateFolderButtons()
        ' The folder tools are usable only while the list has at least one item. Next (cmdCancel)
        ' also needs IsAnySharedFolderSelectedInListview to return True; because the test uses And
        ' rather than AndAlso, that helper runs even when the list is empty.
        cmdEditFolderSettings.Enabled = lvwFolders.Items.Count > 0
        chkSelectAllFolders.Enabled = lvwFolders.Items.Count > 0
        chkHideIdenticalPermissions.Enabled = lvwFolders.Items.Count > 0
        cmdCancel.Enabled = lvwFolders.Items.Count > 0 And IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

    Private Sub ToggleAllFolders(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' CheckState 1 is Checked, so only a fully checked box passes True. Unchecked (0) and
        ' Indeterminate (2) both pass False.
        ModifyListItemCheckState(lvwFolders, chkSelectAllFolders.CheckState = 1)

        ' Re-evaluated after the bulk change so Next reflects the new selection.
        cmdCancel.Enabled = IsAnySharedFolderSelectedInListview(lvwFolders)
    End Sub

    Private Sub AddAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        Dim xNode As System.Windows.Forms.TreeNode
        Dim lsAcctName As String
        Dim lsType2Save As String = ""
        Dim vItems As Object = Nothing

        ' Nothing is added unless ValidateInput accepts the domain and account text boxes.
        If ValidateInput(False, True) = True Then
            ' The account is stored as "domain\account" with both parts trimmed. For example, "
            ' CORP " and " jdoe " become "CORP\jdoe".
            lsAcctName = Trim(txtDomName.Text) & "\" & Trim(txtAcctName.Text)

            ' The tag is two characters built from the checked radio buttons. The first is the
            ' first letter of the domain option's caption and the second is the first letter of
            ' the account-type option's caption; captions starting with X and Y give "XY". With
            ' nothing checked, the tag stays empty.
            If optDom0.Checked Then
                lsType2Save = Microsoft.VisualBasic.Left(optDom0.Text, 1)
            ElseIf optDom1.Checked Then
                lsType2Save = Microsoft.VisualBasic.Left(optDom1.Text, 1)
            End If

            If optAcctType0.Checked Then
                lsType2Save &= Microsoft.VisualBasic.Left(optAcctType0.Text, 1)
            ElseIf optAcctType1.Checked = True Then
                lsType2Save &= Microsoft.VisualBasic.Left(optAcctType1.Text, 1)
            ElseIf optAcctType2.Checked = True Then
                lsType2Save &= Microsoft.VisualBasic.Left(optAcctType2.Text, 1)
            End If

            ' The node key is lower-cased while the displayed text keeps its case. Key lookups are
            ' therefore case-insensitive, and RemoveAccount uses this lower-cased key in its
            ' delete criterion.
            xNode = tvwAccounts.Nodes.Add(LCase(lsAcctName), lsAcctName)
            xNode.Tag = lsType2Save
            tvwAccounts.SelectedNode = xNode
            xNode.Checked = True
            ' OnSelectedNodeChecked and UpdateRemoveButtonState are called directly with synthetic
            ' event arguments, so the new node gets the same handling as one the user checked and
            ' clicked.
            OnSelectedNodeChecked(tvwAccounts, New System.Windows.Forms.TreeViewEventArgs(xNode))
            xNode.EnsureVisible()
            UpdateRemoveButtonState(tvwAccounts, New System.Windows.Forms.TreeNodeMouseClickEventArgs(xNode, MouseButtons.None, 0, 0, 0))

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' The ADODB connection is created late-bound through COM, so the Execute call below is
            ' resolved at run time.
            vItems = CreateObject("ADODB.Connection")

            ' The row is written only if OpenConnection succeeds. If it fails, the node stays in
            ' the tree without a matching tbltCustomList row.
            If OpenConnection(vItems, GObj_DataHandler.DbName("Schedule")) Then
                ' Each value goes through Quotes before concatenation. ReportID is the name of the
                ' report node selected in tvwInput, which ties the account to that report.
                vItems.Execute("insert into tbltCustomList (ReportID,NodeText,NodeTag) values (" & Quotes(tvwInput.SelectedNode.Name) & "," & Quotes(lsAcctName) & "," & Quotes(lsType2Save) & ")", , adExecuteNoRecords)
                CloseConnection(vItems)
            End If

            System.Windows.Forms.Cursor.Current = Cursors.Default

            ' Resets the entry controls so the next account starts blank. optAcctType0 is
            ' re-enabled and optDom0's Tag is cleared.
            txtDomName.Text = ""
            txtAcctName.Text = ""
            optAcctType0.Enabled = True
            optDom0.Tag = ""
            optDom0.Checked = False
            optDom1.Checked = False
            optAcctType0.Checked = False
            optAcctType1.Checked = False
            optAcctType2.Checked = False
        End If

    End Sub

    Private Sub AddFolder(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        ' Any run-time error jumps to the handler at the end, which only logs it.
        On Error GoTo cmdAddFolder_Click_Error

        Dim lsFolderPath As String = ""
        Dim lsComputerName As String = ""
        Dim lsDomain As String = ""
        Dim lsServerName As String = ""
        Dim lsMessage As String
        Dim lvarError As Object = Nothing


        lsFolderPath = Trim(txtFolderPath.Text)
        ' Strips exactly one trailing backslash, so "\\srv\share\" becomes "\\srv\share" before
        ' validation and the duplicate check.
        If Microsoft.VisualBasic.Right(lsFolderPath, 1) = "\" Then
            lsFolderPath = Microsoft.VisualBasic.Mid(lsFolderPath, 1, Len(lsFolderPath) - 1)
        End If
        If IsValidUNCPath(lsFolderPath) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        ' The duplicate check runs on the normalised path, so "\\srv\share" and "\\srv\share\"
        ' count as the same entry.
        If ListItemPresent(lvwFolders, lsFolderPath) = True Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        ' When GB_FullVersion is False, the computer named in the UNC path must resolve to a
        ' domain found in gvarAppEvaluationDomainList. Otherwise the folder is rejected.
        If mGlob.GB_FullVersion = False Then
            If GetComputerNameFromUncPath(lsFolderPath, lsComputerName) = True Then


                ' The handle is passed as an Int32. The domain name, server name and any error
                ' come back through the ByRef arguments.
                If GetComputerDomainName(lsComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, lsDomain, lsServerName, lvarError) = True Then
                    If (ISEmpty(lsDomain) = False) Then
                        If (LookupEvaluationDomainList(lsDomain, gvarAppEvaluationDomainList) = False) Then
                            ShowAppEvalDomainRestrictionMessage()
                            Exit Sub
                        End If
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                        Exit Sub
                    End If
                Else
                    lsMessage = "An unknown error occurred."
                    If (Not IsNothing(lvarError)) Then
                        ' When the lookup fails, the message shown is element 1 of the returned
                        ' error array.
                        lsMessage = lvarError(1)
                        lvarError = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." + vbNewLine + vbNewLine + "The following error occurred while connecting to " + Trim(lsComputerName) + ":" + vbNewLine + lsMessage, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If

            End If

        End If

        AddFolderToList(lvwFolders, lsFolderPath, _folderItems)
        lvwFolders.Items(LCase(lsFolderPath)).Checked = True

        UpdateFolderButtons()

        ' Clearing the text box means a later Next press in GoToNextStep advances instead of
        ' adding the folder again.
        txtFolderPath.Text = Nothing

        If (Not IsNothing(lvarError)) Then
            lvarError = Nothing
        End If
        Exit Sub

cmdAddFolder_Click_Error:

        ' Errors are logged only; the user sees no message and the list is left as it was at the
        ' point of failure.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-BuiltinReportWizard", "cmdAddFolder_Click")
    End Sub

    Private Sub ConfigureFolderListView(ByRef aSourceListview As System.Windows.Forms.ListView)

        '-------------------------------------------------------------------------
        ' this function initialises the listview used to display the folder paths
        '-------------------------------------------------------------------------

        With aSourceListview
            ' Sort is called before Sorting is set to Ascending. The list is cleared afterwards,
            ' so later additions follow the ascending setting.
            .Sort()
            .Sorting = System.Windows.Forms.SortOrder.Ascending
            .LabelEdit = False
            .FullRowSelect = True
            .CheckBoxes = True
            .HideSelection = False
            .View = System.Windows.Forms.View.Details
            .Items.Clear()
            .Columns.Clear()
            .Columns.Add("Folder Path")
            .Columns.Add("Include sub-folders")
            .Columns.Add("Folder level")
            ' Columns get 60/20/20 percent of the control width through a twips round trip. A
            ' 500-pixel list gives about 300, 100 and 100 pixels.
            .Columns.Item(0).Width = VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(.Width) * 0.6))
            .Columns.Item(1).Width = VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(.Width) * 0.2))
            .Columns.Item(2).Width = VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(.Width) * 0.2))
        End With

    End Sub

    Private Sub ConfirmClose(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        ' From step 2 onward the user has made choices, so closing asks first. DefaultButton2
        ' makes "No" the default answer.
        If _currentStep >= 2 Then
            If MsgBox("Are you sure you want to close the Built-in Reports Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Auditor") = MsgBoxResult.Yes Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    Private Sub EditFolderOptions(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolderSettings.Click

        ' Only the first selected item is edited.
        If lvwFolders.SelectedItems.Count > 0 Then
            Dim lSharedFolderInfo As New NTFSAuditorCommon.SharedFolderInfo
            lSharedFolderInfo.SharedFolderName = lvwFolders.SelectedItems(0).Text
            ' CBool needs the sub-item text to be "True" or "False"; any other text raises an
            ' error.
            lSharedFolderInfo.IncludeSubFolders = CBool(lvwFolders.SelectedItems(0).SubItems(1).Text)
            ' "All" and "Not Applicable" both map to level 0. Any other text must parse as a
            ' Short, so "3" becomes 3.
            If lvwFolders.SelectedItems(0).SubItems(2).Text = "All" Or lvwFolders.SelectedItems(0).SubItems(2).Text = "Not Applicable" Then
                lSharedFolderInfo.SubFolderLevel = 0
            Else
                lSharedFolderInfo.SubFolderLevel = CShort(lvwFolders.SelectedItems(0).SubItems(2).Text)
            End If

            ' The dialog receives the shared collection and the list view itself, so it can update
            ' both directly while shown modally.
            lSharedFolderInfo.SharedFoldersListCollection = _folderItems
            lSharedFolderInfo.SourceSharedFoldersListview = lvwFolders
            frmFolderOptions.gSharedFolderInfo = lSharedFolderInfo
            frmFolderOptions.ShowDialog()
            lSharedFolderInfo = Nothing
        End If
    End Sub

    Private Sub ExportReport(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExport.Click
        ' The header is taken from the title box at the moment of export.
        ReportHeaderName = Trim(txtTitle.Text)
        ShowReportViewer(Me, ReportViewerSQLQuery, ReportDBName, ReportConstants.ExportDialogAction.ShowExportDialog, "Nothing", Nothing)
    End Sub


    ''' <summary>
    ''' Handles cmdOK, which InitializeWizard captions "&amp;Back".
    ''' </summary>
    Private Sub GoToPreviousStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        If _currentStep = _lastStep Then
            ' At the last step, while the settings or description frame is visible, Back stays on
            ' the same step. ToggleFrames is still called, so it can switch panels without a step
            ' change.
            If frSettings.Visible = True Or FraDescription.Visible = True Then
                'nop  ( Keep at Step 3 )
            Else
                _currentStep -= 1
            End If
        Else
            _currentStep -= 1
        End If

        lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_lastStep)

        ' Going back always re-arms Next with the caption "&Next".
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()

    End Sub

    ''' <summary>
    ''' Handles cmdCancel, which serves as the wizard's Next button.
    ''' </summary>
    Private Sub GoToNextStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        On Error GoTo cmdCancel_Click_Error

        Dim lvarError As Object = Nothing 'For storing server/domain path value (will be passed to Domain scanner)
        Dim lsDomainName As String = ""
        Dim lsServerName As String = ""
        Dim lsMessage As String = ""


        ' When GB_FullVersion is False, each visible server-selection frame must pass the domain
        ' check. Choosing "All" at step 2 is refused outright.
        If mGlob.GB_FullVersion = False Then

            If frServer.Visible = True Then
                If _currentStep = 2 And GetOption() = "All" Then
                    ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                ElseIf _currentStep = 2 And GetOption() = "Selected" Then
                    If Not EnumerateAndValidateHostSelection(tvwDomServers, False) Then
                        ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                End If
            End If

            If (_currentStep = 2 And Me.frUserListServerSelection.Visible = True) Then
                If (IsValidHostSelection(tvwUserListServers.SelectedNode) = False) Then
                    ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                End If
            End If


            If (Me.frShareListServerSelection.Visible = True) Then
                If Not EnumerateAndValidateHostSelection(tvwSharedFolderListServers, False) Then
                    ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                End If
            End If

        End If

        ' The "Single" server option at step 2 validates the typed server name. When
        ' GB_FullVersion is False, it also checks that server's domain the same way AddFolder
        ' does.
        If _currentStep = 2 And GetOption() = "Single" Then
            Cursor.Current = Cursors.WaitCursor
            If Not IsValidServerName(Trim(txtServerName.Text)) Then
                Cursor.Current = Cursors.Default
                MsgBox("Please check the server name.", MsgBoxStyle.Information, "NTFS Security Auditor")
                Exit Sub
            End If

            If mGlob.GB_FullVersion = False Then

                If GetComputerDomainName(Trim(txtServerName.Text), Nothing, Nothing, True, Me.Handle.ToInt32, lsDomainName, lsServerName, lvarError) = True Then
                    If (ISEmpty(lsDomainName) = False) Then
                        If (LookupEvaluationDomainList(lsDomainName, gvarAppEvaluationDomainList) = False) Then
                            Cursor.Current = Cursors.Default
                            ShowAppEvalDomainRestrictionMessage()
                            Exit Sub
                        End If
                    Else
                        Cursor.Current = Cursors.Default
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                        Exit Sub
                    End If
                Else
                    lsMessage = "An unknown error occurred."
                    If (Not IsNothing(lvarError)) Then
                        lsMessage = lvarError(1)
                        lvarError = Nothing
                    End If
                    Cursor.Current = Cursors.Default
                    MsgBox("Unable to determine domain name to which the computer belongs." + vbNewLine + vbNewLine + "The following error occurred while connecting to " + Trim(txtServerName.Text) + ":" + vbNewLine + lsMessage, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Exit Sub
                End If

            End If

            Cursor.Current = Cursors.Default
        End If

        ' If the folder box has focus and holds text, this click adds the folder and stays on the
        ' current step.
        If Not Me.ActiveControl Is Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(Me.txtFolderPath.Text)) <> 0 Then
                    AddFolder(Me.cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If

        ' The step is only advanced below _lastStep. The label is then set again unconditionally,
        ' so it is refreshed even at the last step.
        If _currentStep < _lastStep Then
            _currentStep += 1
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_lastStep)
        End If

        lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_lastStep)
        cmdOK.Enabled = True

        ' ToggleFrames shows the panel for the new _currentStep.
        ToggleFrames()

        Exit Sub

cmdCancel_Click_Error:

        ' Errors are logged without a message, and the step is left unchanged unless the error
        ' happened after the increment.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-BuiltinReportWizard", "cmdCancel_Click")
    End Sub


    Private Sub UpdateActionLabel()

        ' Stays 0 at step 1 or when no report is selected. A value of 0 falls into the
        ' domain/server branches below.
        Dim lngReportID As Short

        If _currentStep > 1 Then
            If Not tvwInput.SelectedNode Is Nothing Then
                Dim lsNodeName As String = tvwInput.SelectedNode.Name
                ' Removing "Report" from the node name and converting the rest to Short turns
                ' "Report225" into 225. A remainder that is not numeric raises an error.
                lngReportID = Replace(lsNodeName, "Report", "")
            End If
        End If

        If _currentStep = 1 Then
            lblAction.Text = ":  Select Report"

        ElseIf _currentStep = 2 Then

            ' IDs 201 to 299 are user reports. Of these, 221 and above are user lists and 201 to
            ' 220 are shared-folder reports; every other ID uses the domain/server wording.
            If lngReportID > 200 And lngReportID < 300 Then ' User Reports

                If lngReportID > 220 Then ' User Lists
                    lblAction.Text = ":  Select a server for Users-list"

                Else 'Shared Folder Reports
                    lblAction.Text = ":  Select server(s) for Shared Folders-list"
                End If
            Else
                lblAction.Text = ":  Select Domain(s)/Server(s)"
            End If

        ElseIf _currentStep = 3 Then

            If lngReportID > 200 And lngReportID < 300 Then ' User Reports

                If lngReportID > 220 Then ' User Lists
                    lblAction.Text = ":  Select User/Group Account(s)"
                Else 'Shared Folder Reports
                    lblAction.Text = ": Select Shared Folder(s)"
                End If
            Else
                lblAction.Text = ":  Select Report Criteria"
            End If

        ElseIf _currentStep = 4 Then

            ' Steps 4 and 5 have wording only for user-list reports (221 to 299). For any other
            ' report the label keeps its previous text.
            If lngReportID > 200 And lngReportID < 300 Then ' User Reports
                If lngReportID > 220 Then ' User Lists
                    lblAction.Text = ":  Select server(s) for Shared Folders-list"
                End If
            End If


        ElseIf _currentStep = 5 Then

            If lngReportID > 200 And lngReportID < 300 Then ' User Reports
                If lngReportID > 220 Then ' User Lists
                    lblAction.Text = ":  Select Shared Folder(s)"
                End If
            End If

        End If

    End Sub

    Private Sub PreviewReport(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPreview.Click
        Try
            ReportHeaderName = Trim(Me.txtTitle.Text)
            ShowReportViewer(Me, ReportViewerSQLQuery, ReportDBName, ReportConstants.ExportDialogAction.ShowReportViewWindow, "Nothing", Nothing)

        Catch exp As Exception
            ' The Err object is populated inside the Catch, so its number and description match
            ' the caught exception.
            mGlob.WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "cmdPreview_Click")
        End Try
    End Sub

    Private Sub EnableClose(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefresh.Click
        ' Sets _collectSubFolders and redraws the panels through ToggleFrames, then moves focus to
        ' the Close button.
        _collectSubFolders = True
        ToggleFrames()
        cmdClose.Focus()
    End Sub

    Private Sub RemoveAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        Dim lsNodeName As String
        Dim lsNewSelection As String

        ' Nodes with an empty Tag are skipped. Nodes added by AddAccount carry the type code in
        ' Tag.
        If tvwAccounts.SelectedNode Is Nothing Then Exit Sub

        If tvwAccounts.SelectedNode.Tag = "" Then Exit Sub
        lsNodeName = tvwAccounts.SelectedNode.Name


        ' Selection moves to the next sibling if there is one, otherwise to the previous sibling,
        ' otherwise to nothing (an empty key).
        If tvwAccounts.Nodes(lsNodeName).NextNode Is Nothing And tvwAccounts.Nodes(lsNodeName).PrevNode Is Nothing Then
            lsNewSelection = ""
        ElseIf tvwAccounts.Nodes(lsNodeName).NextNode Is Nothing Then
            lsNewSelection = tvwAccounts.Nodes(lsNodeName).PrevNode.Name
        Else
            lsNewSelection = tvwAccounts.Nodes(lsNodeName).NextNode.Name
        End If

        Cursor.Current = Cursors.WaitCursor

        ' The criterion matches rows for the selected report whose TaskName is null and whose
        ' lower-cased NodeText equals the lower-cased node key, the same value AddAccount
        ' inserted.
        Zap("tbltCustomList", GObj_DataHandler.DbName("Schedule"), "[ReportID] = " & Quotes(tvwInput.SelectedNode.Name) & " and [TaskName] is null and lcase([NodeText]) = " & LCase(Quotes(lsNodeName)))

        Cursor.Current = Cursors.Default

        tvwAccounts.Nodes.RemoveByKey(lsNodeName)
        ' Nodes("") matches no key, so removing the only node leaves no selection.
        tvwAccounts.SelectedNode = tvwAccounts.Nodes(lsNewSelection)
        UpdateRemoveButtonState(tvwAccounts, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwAccounts.SelectedNode, MouseButtons.None, 0, 0, 0))

        ' CountCheckedNodes refreshes _checkedNodeCount. Next stays enabled only while at least
        ' one account is checked.
        CountCheckedNodes(tvwAccounts)

        cmdCancel.Enabled = _checkedNodeCount > 0

    End Sub

    Private Sub RemoveSelectedFolder()
        ' With no focused item both removals raise errors that are ignored, and the buttons are
        ' still refreshed.
        On Error Resume Next

        ' _folderItems is keyed by the item's display text.
        _folderItems.Remove(lvwFolders.FocusedItem.Text)
        lvwFolders.Items.RemoveAt(lvwFolders.FocusedItem.Index)

        UpdateFolderButtons()
    End Sub

    Private Sub AddAccountsFromDomain(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowAccounts.Click

        Dim lsDomain As String

        ' CheckState 0 is Unchecked, so at least one account type must be ticked.
        If chkUser.CheckState = 0 And chkGlobalGroup.CheckState = 0 And chkLocalGroup.CheckState = 0 Then
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Sub
        End If

        ' Only the first child of the "dc" root is used. Text after the first backslash is kept,
        ' so "CORP\DC01" becomes "DC01".
        If tvwSelected.Nodes("dc").GetNodeCount(False) > 0 Then
            lsDomain = tvwSelected.Nodes("dc").FirstNode.Text
            If InStr(lsDomain, "\") <> 0 Then
                lsDomain = Mid(lsDomain, InStr(lsDomain, "\") + 1)
            End If
            BuildAccountTypeFilter(lvwAccountsList, lsDomain, GObj_DataHandler.DbName("Enumerator"))
        End If

    End Sub
    Private Sub InitializeWizard(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error GoTo Err_Handler

        ' The steps below depend on their order. SetDataHandler must run before GObj_DataHandler
        ' is used, and LoadBRReports must add at least one node, or selecting item 0 raises an
        ' error and jumps to the handler.
        Cursor.Current = Cursors.WaitCursor

        'Delete Eval Domain List
        Zap("tblDomains", mGlob.CurrentPath("ARKMain.lst", True), "")
        Zap("tblServers", mGlob.CurrentPath("ARKMain.lst", True), "")

        Zap("tblADDomains", mGlob.CurrentPath("ARKMain.lst", True), "")
        Zap("tblADServers", mGlob.CurrentPath("ARKMain.lst", True), "")

        ' HasPrinter only ever sets the flag to True, so it is reset here first.
        mblnHasPrinter = False
        HasPrinter()

        _checkedItemCount = 0
        _accountCount = 0
        _selectedDomainCount = 0
        ' The wizard starts at step 1 of 3. Back and Next are disabled until a report is chosen.
        _currentStep = 1
        _lastStep = 3
        _collectSubFolders = False

        tvwInput.Nodes.Clear()
        optDomServers0.Checked = True

        SetDataHandler(Me, "Reports")

        ' The schema check depends on the back end: Access databases go through CheckDb and SQL
        ' Server databases through CheckSQLDBTables.
        If (ADConnectionManager.BackEndDatabase = NTFSAuditorConstants.DatabaseType.Access) Then
            GObj_DataHandler.CheckDb("Reports")
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorConstants.DatabaseType.SQLServer) Then
            GObj_DataHandler.CheckSQLDBTables("Reports")
        End If

        LoadBRReports()

        tvwInput.SelectedNode = tvwInput.Nodes.Item(0)

        lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_lastStep)
        ' Places the action label 10 twips to the right of the step label.
        lblAction.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10)
        UpdateActionLabel()

        cmdOK.Text = "&Back"
        cmdCancel.Text = "&Next"

        cmdOK.Enabled = False
        cmdCancel.Enabled = False

        If (ADConnectionManager.BackEndDatabase = NTFSAuditorConstants.DatabaseType.Access) Then
            GObj_DataHandler.CheckDb("Enumerator")
        ElseIf (ADConnectionManager.BackEndDatabase = NTFSAuditorConstants.DatabaseType.SQLServer) Then
            GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If

        txtStatus.Visible = False
        txtCurrentlyProcessedFolderName.Visible = False
        tvwUserListServers.HideSelection = False

        ' All three account types start ticked, so AddAccountsFromDomain passes its type check by
        ' default.
        chkUser.CheckState = 1
        chkLocalGroup.CheckState = 1
        chkGlobalGroup.CheckState = 1

        ConfigureFolderListView(lvwFolders)
        ConfigureListColumns()

        PopulateServerTree(tvwSelected)

        cmdAddFolder.Enabled = False

        _lastSelectedName = "."

        ' Every panel and result button starts hidden. ToggleFrames later shows the ones that fit
        ' the current step.
        frServer.Visible = False
        frUserListServerSelection.Visible = False
        frSelectAccounts.Visible = False
        frShareListServerSelection.Visible = False
        frFolders.Visible = False
        frCriteria.Visible = False
        frSettings.Visible = False
        FraDescription.Visible = False
        frStatus.Visible = False
        cmdExport.Visible = False
        cmdPreview.Visible = False
        cmdRefresh.Visible = False

        ' From here on, errors are ignored rather than sent to the handler.
        On Error Resume Next ' Added (Temp Fix)
        ResultGrid.ColumnCount = 1
        Cursor.Current = Cursors.Default

        Exit Sub

Err_Handler:
        Cursor.Current = Cursors.Default
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-BuiltinReportWizard", "Form_Load")
    End Sub

    '' Find Printer
    Public Sub HasPrinter()
        ' Any enumeration error is ignored, which leaves the flag as it was.
        On Error Resume Next ' Added (Temp Fix)
        Dim oPrinter As Object
        ' The flag becomes True as soon as at least one printer is installed. With none installed
        ' the loop body never runs.
        For Each oPrinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            mblnHasPrinter = True
        Next oPrinter
    End Sub

End Class
End Namespace
