' Runs the archive-comparison wizard. The panel-switching methods bring one page to the front and
' set the Back, Next and Finish buttons. The list and tree handlers keep the reference archive out
' of the compared set and rebuild the report trees from the CSV files found in the archive
' folders. The cmdFinish handler gathers the choices into ComparisonInputs. In the "By Date"
' category it builds one set of inputs; in "By reports" it builds one per report node from the
' time-period trees. It then closes the wizard and either exports through frmComparison or opens
' result windows under MainForm, with DatabaseHelper.SelectedCategory as the state shared by the
' radio handler, the summaries and RunComparison.
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Makes CurrrentItem the only checked and selected entry. Items are matched by ImageKey rather
    ''' than by reference, so any other item sharing the current item's ImageKey is left as it was.
    ''' </summary>
    Private Sub UncheckOtherItems(ByVal displayarea As ListView, ByVal CurrrentItem As ListViewItem)
        Try
            For Each item As ListViewItem In displayarea.Items
                If item.ImageKey <> CurrrentItem.ImageKey Then
                    ' Unchecking raises ItemChecked again for that item, so the list's own handler
                    ' runs once per item changed here.
                    item.Checked = False
                    item.Selected = False
                End If
            Next

            CurrrentItem.Selected = True
            CurrrentItem.Checked = True
        Catch ex As Exception
            ' Errors are shown to the user rather than logged, unlike the panel methods further
            ' down.
            MessageBox.Show(ex.Message, "UnCheckOtheritems")
        End Try

    End Sub


    ''' <summary>
    ''' Works the same as UncheckOtherItems, including the ImageKey match, but is public and reports
    ''' errors under its own caption.
    ''' </summary>
    Public Sub SelectOnlyReference(ByVal displayarea As ListView, ByVal CurrrentItem As ListViewItem)
        Try
            For Each item As ListViewItem In displayarea.Items
                If item.ImageKey <> CurrrentItem.ImageKey Then
                    item.Checked = False
                    item.Selected = False

                End If
            Next

            CurrrentItem.Selected = True
            CurrrentItem.Checked = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SelectOnlyReference")
        End Try
    End Sub
#Region "Directory construction"

    ''' <summary>
    ''' Clears only the selection of the other items; their check marks are kept. This lets the
    ''' highlight move without changing which archives are chosen.
    ''' </summary>
    Private Sub DeselectOtherItems(ByVal DisplayArea As ListView, ByVal CurrrentItem As ListViewItem)
        Try
            For Each item As ListViewItem In DisplayArea.Items
                If item.ImageKey <> CurrrentItem.ImageKey Then

                    item.Selected = False

                End If
            Next

            CurrrentItem.Selected = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "UnCheckOtheritems")
        End Try

    End Sub


#End Region


    ''' <summary>
    ''' Loads the archive list for the clicked group, then reapplies the select-all state to the
    ''' newly loaded items.
    ''' </summary>
    Private Sub ArchiveTreeNodeClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvArchiveNameCompSelByArchives.NodeMouseClick
        Dim objSender As New Object

        ' Clicking the root node leaves the current list as it is, but the select-all pass below
        ' still runs.
        If (e.Node.Name <> "ArchiveNamesRootNode") Then
            LoadArchiveTimeDetailsByGroup(lstvArchiveNameCompSelByArchives, e.Node.Text)
        End If

        ' objSender is only a placeholder, because OnSelectAllCheckedChanged reads the checkbox
        ' itself and ignores its arguments.
        OnSelectAllCheckedChanged(objSender, New EventArgs)
    End Sub

    Private Sub OnCategoryCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optByreport.CheckedChanged, optByDate.CheckedChanged
        ' Both radios are handled here, so one switch runs this twice. Reading optByDate
        ' keeps the result the same either way. These strings must match the ones tested in
        ' RunComparison exactly.
        If Me.optByDate.Checked Then
            DatabaseHelper.SelectedCategory = "By Date"
        Else
            DatabaseHelper.SelectedCategory = "By reports"
        End If
        ' Refreshes the current step so that it reflects the newly chosen category.
        SetStepDetails(_currentStep, True)
    End Sub


    ''' <summary>
    ''' Both radios are handled here. The result is read from optShowresults alone, so it is the
    ''' same whichever radio raised the event.
    ''' </summary>
    Private Sub OnResultOptionChecked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optShowresults.CheckedChanged, optExportresults.CheckedChanged

        If optShowresults.Checked = True Then
            ' Showing results needs no export settings, so the options group is disabled; choosing
            ' export enables it again.
            SetExportOptionsEnabled(False)
        Else
            SetExportOptionsEnabled(True)
        End If

    End Sub

    Private Sub SetExportOptionsEnabled(ByVal bEnbalelocationSection As Boolean)
        OptionsGroupBox.Enabled = bEnbalelocationSection
    End Sub

    ''' <summary>
    ''' Writes the chosen folder into the given text box. If the dialog is cancelled, the box keeps
    ''' its old text.
    ''' </summary>
    Private Sub BrowseFolderToTextBox(ByVal foldertext As TextBox)

        Dim P_objfolderDialog As New FolderBrowserDialog
        Try


            P_objfolderDialog.ShowNewFolderButton = True
            ' With Desktop as the root, the user can browse the whole desktop tree, including
            ' drives and the network.
            P_objfolderDialog.RootFolder = Environment.SpecialFolder.Desktop
            If (P_objfolderDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                foldertext.Text = P_objfolderDialog.SelectedPath
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ShowBrowseoption")
        End Try
    End Sub

    Private Sub OnBrowseExportClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExportBrowse.Click
        ' txtExportpath holds the export folder that RunComparison passes as Exportpath.
        BrowseFolderToTextBox(txtExportpath)
    End Sub


    Public Function IsPermissionReport(ByVal reportname As String) As Boolean
        Try

        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsPermissionReport")
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the folder holds a .csv file whose name without extension equals
    ''' reportname. The match is case-sensitive and ordinal. A missing folder gives False, and so
    ''' does an error, after it has been shown.
    ''' </summary>
    Private Function HasComparedArchive(ByVal P_strCommonReportsDirectory As String, ByVal reportname As String) As Boolean
        Dim returnvalue As Boolean = False
        Dim path As String
        Try
            If (IO.Directory.Exists(P_strCommonReportsDirectory)) Then
                For Each File As String In IO.Directory.GetFiles(P_strCommonReportsDirectory, "*.csv")
                    path = File
                    path = IO.Path.GetFileNameWithoutExtension(path)
                    If String.Equals(path, reportname) Then
                        returnvalue = True
                        ' One match is enough, so the scan of the remaining files stops here.
                        Exit For

                    End If

                Next

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsvalidComparedArchive")
        End Try
        Return returnvalue
    End Function


    ''' <summary>
    ''' Each page method changes the z-order: it sends the earlier pages back, brings its own panel
    ''' to the front and sets the buttons for that step. This is the second page of the by-archives
    ''' path.
    ''' </summary>
    Public Sub GetReferenceselectionForwardByarchives()
        Try

            WizardPagePanel.SendToBack()
            pnlRefSelByArchives.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdFinish.Enabled = False
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetReferenceselectionForwardByarchives")
        End Try
    End Sub


    Public Sub GetComparedSelectionForwardByarchives()
        Try

            WizardPagePanel.SendToBack()
            ' The panels overlap, so every earlier page must be sent back before TargetPanel can
            ' show on top.
            pnlRefSelByArchives.SendToBack()
            TargetPanel.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdFinish.Enabled = False
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetComparedSelectionForwardByarchives")
        End Try
    End Sub


    Public Sub GetExporSettingsForwardByarchives()
        Try

            WizardPagePanel.SendToBack()
            pnlRefSelByArchives.SendToBack()
            TargetPanel.SendToBack()
            pnlExportSettings.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdFinish.Enabled = False
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetExporSettingsForwardByarchives")
        End Try
    End Sub

    ''' <summary>
    ''' This is the last page of the by-archives path. Next is disabled and Finish is enabled, so
    ''' the only way forward is to run the comparison.
    ''' </summary>
    Public Sub GetSummaryPanelForwardByarchives()
        Try

            WizardPagePanel.SendToBack()
            pnlRefSelByArchives.SendToBack()
            TargetPanel.SendToBack()
            pnlExportSettings.SendToBack()
            SummaryPanel.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = False
            cmdFinish.Enabled = True
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSummaryPanelForwardByarchives")
        End Try
    End Sub

#Region "Getselection Forward by reports "

    ''' <summary>
    ''' Next stays disabled on this page and is left for other code to enable once reports are
    ''' chosen. Unlike the by-archives methods, these have no Try block, so an exception here
    ''' reaches the caller.
    ''' </summary>
    Public Sub GetReportselectionForwardByreports()

        WizardPagePanel.SendToBack()
        PnlRepSelByReports.BringToFront()
        cmdBack.Enabled = True
        cmdNext.Enabled = False
        cmdFinish.Enabled = False
    End Sub

    ''' <summary>
    ''' Opens the second pane of the split container and rebuilds the server tree from nothing: it
    ''' is cleared first so the two loaders do not add duplicate nodes, and the domain nodes are
    ''' added after the server nodes.
    ''' </summary>
    Public Sub GetServerSelection_Forward_Byreports()

        WizardPagePanel.SendToBack()
        PnlRepSelByReports.SendToBack()
        PnlServerSelByreports.BringToFront()
        ArchiveSplitContainer.Panel2Collapsed = False


        trvSerSettingsByreports.Nodes.Clear()
        UpdateTreeview()
        UpdateTreeview_Domains()

        cmdBack.Enabled = True
        cmdNext.Enabled = True
        cmdFinish.Enabled = False
    End Sub

    Public Sub GetExporSettings_Forward_Byreports()

        WizardPagePanel.SendToBack()
        pnlExportSettings.BringToFront()
        cmdBack.Enabled = True
        cmdNext.Enabled = True
        cmdFinish.Enabled = False
    End Sub

    ''' <summary>
    ''' Finish is already enabled on both time-period pages, so the comparison can be started there
    ''' without going through export settings or the summary.
    ''' </summary>
    Public Sub GetReferenceServer_TimePeriods_byreports()
        WizardPagePanel.SendToBack()
        PnlRepSelByReports.SendToBack()
        PnlServerSelByreports.SendToBack()
        pnlRefServerTimeSelByreports.BringToFront()

        cmdBack.Enabled = True
        cmdNext.Enabled = True
        cmdFinish.Enabled = True
    End Sub

    Public Sub GetComparedServer_TimePeriods_byreports()
        WizardPagePanel.SendToBack()
        PnlRepSelByReports.SendToBack()
        PnlServerSelByreports.SendToBack()
        pnlRefServerTimeSelByreports.SendToBack()
        pnlCompTimeSelection.BringToFront()

        cmdBack.Enabled = True
        cmdNext.Enabled = True
        cmdFinish.Enabled = True
    End Sub

    ''' <summary>
    ''' Only the first page and the export settings panel are sent back here. The summary is
    ''' expected to be brought forward from the export settings page.
    ''' </summary>
    Public Sub GetSummaryPanel_Forward_Byreports()

        WizardPagePanel.SendToBack()
        pnlExportSettings.SendToBack()
        SummaryPanel.BringToFront()
        cmdBack.Enabled = True
        cmdNext.Enabled = False
        cmdFinish.Enabled = True
    End Sub


#End Region

    ''' <summary>
    ''' Rebuilds the summary text from nothing by clearing it first. It lists the category, then the
    ''' reference archive, then the compared archives as a list numbered from 1, each followed by a
    ''' blank line, with the paths formatted by GetArchiveFormatDetails.
    ''' </summary>
    Public Function WriteSummaryPanel() As Boolean
        Dim listIndexNumber As Integer = 1

        Try
            SummaryRichTextBox.Clear()
            DatabaseHelper.MakeUnderline("Summary" & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold("Selected category:" & Space(2) & DatabaseHelper.SelectedCategory & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold("Reference archive" & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeNormal(DatabaseHelper.GetArchiveFormatDetails(ReferenceArchivePath) & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold("Compared archive(s)" & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)


            For Each comparedArchivesname As String In CompareArchiveList

                ' With three compared archives, the entries read "1. ...", "2. ..." and "3. ...".
                ' An empty list leaves the heading with nothing under it.
                DatabaseHelper.MakeNormal(listIndexNumber & "." & Space(1) & DatabaseHelper.GetArchiveFormatDetails(comparedArchivesname) & vbNewLine, SummaryRichTextBox)
                DatabaseHelper.MakeNormal(vbNewLine, SummaryRichTextBox)
                listIndexNumber = listIndexNumber + 1

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "WriteSummaryPanel")
        End Try

    End Function


    ''' <summary>
    ''' Writes the same layout as WriteSummaryPanel, but takes its archives from the by-reports
    ''' fields ReferenceArchiveForReports and CompareArchiveForReports.
    ''' </summary>
    Public Function WriteSummaryPanel_Byreprots() As Boolean
        Dim listIndexNumber As Integer = 1

        Try
            SummaryRichTextBox.Clear()
            DatabaseHelper.MakeUnderline("Summary" & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold("Selected category:" & Space(2) & DatabaseHelper.SelectedCategory & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold("Reference archive" & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeNormal(DatabaseHelper.GetArchiveFormatDetails(ReferenceArchiveForReports) & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold("Compared archive(s)" & vbNewLine, SummaryRichTextBox)
            DatabaseHelper.MakeBold(vbNewLine, SummaryRichTextBox)


            For Each comparedArchivesname As String In CompareArchiveForReports

                DatabaseHelper.MakeNormal(listIndexNumber & "." & Space(1) & DatabaseHelper.GetArchiveFormatDetails(comparedArchivesname) & vbNewLine, SummaryRichTextBox)
                DatabaseHelper.MakeNormal(vbNewLine, SummaryRichTextBox)
                listIndexNumber = listIndexNumber + 1

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "WriteSummaryPanel")
        End Try

    End Function

    ''' <summary>
    ''' cmdFinish runs the comparison, which is why the panel methods enable Next only on the
    ''' summary and time-period pages.
    ''' </summary>
    Private Sub RunComparison(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFinish.Click


        ' Only the branch that matches the category gets filled: intnitiate_Scan serves "By Date"
        ' and intnitiate_Scans serves "By reports". Any other category value leaves both empty and
        ' sends the empty list down the by-reports path below.
        Dim intnitiate_Scan As New ComparisonInputs
        Dim intnitiate_Scans As New List(Of ComparisonInputs)
        If DatabaseHelper.SelectedCategory = "By Date" Then

            intnitiate_Scan.ReferenceArchive = ReferenceArchivePath
            intnitiate_Scan.CompareArchive = CompareArchiveList
            intnitiate_Scan.Absolutereports = AbsoluteReportList
            intnitiate_Scan.Exportpath = txtExportpath.Text


        ElseIf DatabaseHelper.SelectedCategory = "By reports" Then
            ' One comparison per chosen report: the archive of its reference server's time period
            ' against those of its compared time periods; the report's file is "server-report".
            For Each reportnode As TreeNode In trvRefServerTimeSelByreports.Nodes
                Dim intnitiate_Scan_Per_Files As New ComparisonInputs

                ' FirstOrDefault gives Nothing when no chosen time period of this report maps to
                ' an archive folder. When several do, only the first, in tree order, becomes the
                ' reference.
                intnitiate_Scan_Per_Files.ReferenceArchive = ArchivesOfTimePeriods(trvRefServerTimeSelByreports, reportnode.Text).FirstOrDefault()
                intnitiate_Scan_Per_Files.CompareArchive = ArchivesOfTimePeriods(trvCompTimeSelection, reportnode.Text)
                ' The first child of the report node names the server. For example, server node A
                ' under report node B gives the single report "A-B".
                intnitiate_Scan_Per_Files.Absolutereports = New List(Of String) From {reportnode.Nodes(0).Text & "-" & reportnode.Text}
                intnitiate_Scan_Per_Files.Exportpath = txtExportpath.Text
                intnitiate_Scans.Add(intnitiate_Scan_Per_Files)

            Next

        End If


        ' The routing uses the same category test as above. The export radio chooses between
        ' writing the results to files and opening result windows.
        If DatabaseHelper.SelectedCategory = "By Date" Then
            If optExportresults.Checked Then
                StartExporting(intnitiate_Scan)
            Else
                StartProcedure(intnitiate_Scan)
            End If

        Else
            If optExportresults.Checked Then
                StartExporting_ForReports(intnitiate_Scans)
            Else
                StartProcedure_ForReports(intnitiate_Scans)
            End If
        End If

        ' The Start methods have already closed the form, so this second Close is reached after
        ' the result windows were created.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills a result window from its CompareParmater and shows it as an MDI child of MainForm. The
    ''' combo box lists the formatted archive names, and Itemdictionary maps each of those names
    ''' back to its archive path.
    ''' </summary>
    Public Sub Intalizeresultwindow(ByVal objresultwindow As frmComparison)

        Dim nCount As Integer
        Try


            objresultwindow.Itemdictionary.Clear()


            objresultwindow.ComparedArchivesComboBox.Items.Clear()
            objresultwindow.ReferenceArchiveTextBox.Text = DatabaseHelper.GetArchiveFormatDetails(objresultwindow.CompareParmater.ReferenceArchive)
            ' The Tag keeps the raw archive path, while the Text shows only its formatted
            ' description.
            objresultwindow.ReferenceArchiveTextBox.Tag = objresultwindow.CompareParmater.ReferenceArchive

            For Each items As String In objresultwindow.CompareParmater.CompareArchive
                Dim Archivename As String = String.Empty
                Archivename = DatabaseHelper.GetArchiveFormatDetails(items)
                objresultwindow.ComparedArchivesComboBox.Items.Add(Archivename)

                objresultwindow.Itemdictionary.Add(Archivename, items)

            Next
            nCount = objresultwindow.CompareParmater.CompareArchive.Count
            ' The test is true only when there are two or more compared archives. For example, 3
            ' archives load the tree with True and add "Compare all"; 1 archive loads it with
            ' False and adds no extra entry.
            If nCount >= 1 And nCount <> 1 Then

                DatabaseHelper.LoadTreeviewItemsResultWindow(objresultwindow.CompareParmater.Absolutereports, "Report list", objresultwindow.ReportsTreeView, True)
            Else
                DatabaseHelper.LoadTreeviewItemsResultWindow(objresultwindow.CompareParmater.Absolutereports, "Report list", objresultwindow.ReportsTreeView, False)
            End If
            If nCount >= 1 And nCount <> 1 Then

                objresultwindow.ComparedArchivesComboBox.Items.Add("Compare all")


                ' "Compare all" maps to itself rather than to a path, so code that reads the
                ' dictionary must handle it as a special value.
                objresultwindow.Itemdictionary.Add("Compare all", "Compare all")

            End If
            ' This expects the report tree to be at least three levels deep. If it is not, the
            ' exception is shown in the message box and the window is never shown, because Show
            ' comes later.
            objresultwindow.ReportsTreeView.SelectedNode = objresultwindow.ReportsTreeView.Nodes(0).Nodes(0).Nodes(0)
            objresultwindow.ComparedArchivesComboBox.SelectedIndex = 0

            objresultwindow.MdiParent = My.Forms.MainForm
            objresultwindow.Show()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "LoadAnalyzerwindow")
        End Try


    End Sub

    ''' <summary>
    ''' Fills the window in the same way as Intalizeresultwindow, but guards the first-node and
    ''' first-item selection so that an empty tree or combo box does not stop the window from
    ''' showing. Errors are logged instead of shown.
    ''' </summary>
    Public Sub IntalizeresultwindowByReports(ByVal objresultwindow As frmComparison)

        Dim nCount As Integer
        Try


            objresultwindow.Itemdictionary.Clear()


            objresultwindow.ComparedArchivesComboBox.Items.Clear()
            objresultwindow.ReferenceArchiveTextBox.Text = DatabaseHelper.GetArchiveFormatDetails(objresultwindow.CompareParmater.ReferenceArchive)
            objresultwindow.ReferenceArchiveTextBox.Tag = objresultwindow.CompareParmater.ReferenceArchive

            For Each items As String In objresultwindow.CompareParmater.CompareArchive
                Dim Archivename As String = String.Empty
                Archivename = DatabaseHelper.GetArchiveFormatDetails(items)
                objresultwindow.ComparedArchivesComboBox.Items.Add(Archivename)

                objresultwindow.Itemdictionary.Add(Archivename, items)

            Next
            nCount = objresultwindow.CompareParmater.CompareArchive.Count
            If nCount >= 1 And nCount <> 1 Then

                DatabaseHelper.LoadTreeviewItemsResultWindow(objresultwindow.CompareParmater.Absolutereports, "Report list", objresultwindow.ReportsTreeView, True)
            Else
                DatabaseHelper.LoadTreeviewItemsResultWindow(objresultwindow.CompareParmater.Absolutereports, "Report list", objresultwindow.ReportsTreeView, False)
            End If
            If nCount >= 1 And nCount <> 1 Then

                objresultwindow.ComparedArchivesComboBox.Items.Add("Compare all")


                objresultwindow.Itemdictionary.Add("Compare all", "Compare all")

            End If
            If objresultwindow.ReportsTreeView.Nodes.Count > 0 Then
                objresultwindow.ReportsTreeView.SelectedNode = objresultwindow.ReportsTreeView.Nodes(0).Nodes(0).Nodes(0)
            End If
            If objresultwindow.ComparedArchivesComboBox.Items.Count > 0 Then
                objresultwindow.ComparedArchivesComboBox.SelectedIndex = 0
            End If

            objresultwindow.MdiParent = My.Forms.MainForm
            objresultwindow.Show()

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IntalizeresultwindowByReports")
        End Try


    End Sub


    ''' <summary>
    ''' Any check change on a compared archive rebuilds the report tree. The tree then lists only
    ''' the reports whose CSV file exists in every compared archive.
    ''' </summary>
    Private Sub OnCompareItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lstvArchiveNameCompSelByArchives.ItemChecked

        Dim reportlist As New List(Of String)
        Dim grouplist As New List(Of String)

        ' The reference archive is recognised by its ImageKey. It is unchecked and marked in red,
        ' so it can never be part of the compared set.
        If e.Item.Checked And e.Item.ImageKey = TempReferenceArchive Then
            ' Unchecking here raises ItemChecked again. On that second pass the item is unchecked,
            ' so it takes the rebuild branch below.
            e.Item.Checked = False
            e.Item.BackColor = Drawing.Color.Red
            e.Item.Selected = False
            MessageBox.Show("Please select archive(s) other than reference archive for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf e.Item.Checked Or Not e.Item.Checked Then
            ShowFilteredReports(reportlist)
            GetRootCategories(reportlist, grouplist)

            ' Without a selected group node, the tree's root is labelled "Archive reports".
            If trvArchiveNameCompSelByArchives.SelectedNode IsNot Nothing Then
                LoadCategoryTree(grouplist, reportlist, trvArchiveNameCompSelByArchives.SelectedNode.Text, trvReportListCompSelByArchives)
            Else
                LoadCategoryTree(grouplist, reportlist, "Archive reports", trvReportListCompSelByArchives)
            End If

            trvReportListCompSelByArchives.ExpandAll()
        End If

    End Sub

    Private Sub OnSelectAllCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSelallCompSelByArchives.CheckedChanged
        Try
            ' Select-all flips only the items that are in the opposite state, and it skips the
            ' reference archive. Every item it changes raises ItemChecked, which rebuilds the
            ' report tree once per item.
            If (ChkSelallCompSelByArchives.Checked) Then
                SetCheckedExceptReference(TempReferenceArchive, lstvArchiveNameCompSelByArchives, False, True)
            Else
                SetCheckedExceptReference(TempReferenceArchive, lstvArchiveNameCompSelByArchives, True, False)
            End If

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSelectall_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Sets Checked to Selectionstate only on items whose ImageKey differs from CurrentImagekey and
    ''' whose current state equals currentselectionstate. For example, passing (False, True) checks
    ''' the unchecked items and leaves the checked ones alone.
    ''' </summary>
    Private Sub SetCheckedExceptReference(ByVal CurrentImagekey As String, ByVal DisplayArea As ListView, ByVal currentselectionstate As Boolean, ByVal Selectionstate As Boolean)
        Try
            For Each items As ListViewItem In DisplayArea.Items
                If items.ImageKey <> CurrentImagekey Then
                    If items.Checked = currentselectionstate Then
                        items.Checked = Selectionstate
                    End If
                End If
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SelectAllItems")
        End Try
    End Sub

    ''' <summary>
    ''' Starts the comparison procedure
    ''' </summary>
    ''' <param name="objInputs"></param>
    Public Sub StartProcedure(ByVal objInputs As ComparisonInputs)

        ' The wizard closes before the result window is built, so the new window takes its parent
        ' from My.Forms.MainForm rather than from this form.
        Me.Close()
        Dim objresults As New frmComparison
        objresults.CompareParmater = objInputs


        Intalizeresultwindow(objresults)

    End Sub


    ''' <summary>
    ''' The result window compares one reference archive (CompareParmater): a window for each
    ''' report's inputs.
    ''' </summary>
    Public Sub StartProcedure_ForReports(ByVal objInputs As List(Of ComparisonInputs))
        ' Opens one result window per ComparisonInputs. Each window also receives the whole list
        ' in ReportCompareParameters, alongside its own entry in CompareParmater.
        Me.Close()
        For Each objInput As ComparisonInputs In objInputs
            Dim objresults As New frmComparison
            objresults.ReportCompareParameters = objInputs
            objresults.CompareParmater = objInput

            IntalizeresultwindowByReports(objresults)
        Next
    End Sub

    ''' <summary>
    ''' Export runs through frmComparison.ExportDetails on a window that is never shown, so no
    ''' result window appears.
    ''' </summary>
    Public Sub StartExporting(ByVal objInputs As ComparisonInputs)

        Me.Close()
        Dim objresults As New frmComparison
        objresults.CompareParmater = objInputs
        objresults.ExportDetails()
    End Sub

    Public Sub StartExporting_ForReports(ByVal objInputs As List(Of ComparisonInputs))

        Me.Close()
        ' Each report's inputs are exported separately, and every exporter is given the full list
        ' as well as its own entry.
        For Each objInput As ComparisonInputs In objInputs
            Dim objresults As New frmComparison
            objresults.ReportCompareParameters = objInputs
            objresults.CompareParmater = objInput
            objresults.ExportDetails()
        Next
    End Sub

    ''' <summary>
    ''' The archive folders of the time periods chosen in the reference or compared tree (report,
    ''' server, time period) for a report, or for all reports when it is empty: each period's
    ''' folder from the archive history of its "server-report".
    ''' </summary>
    Private Function ArchivesOfTimePeriods(ByVal tree As TreeView, ByVal reportname As String) As List(Of String)
        ' The tree is walked as report, then server, then time period, matching on the node text
        ' at each level.
        Dim archives As New List(Of String)
        For Each reportnode As TreeNode In tree.Nodes
            If reportname = "" OrElse reportnode.Text = reportname Then
                For Each servernode As TreeNode In reportnode.Nodes
                    ' The history is looked up by "server-report". Each period's text is the key
                    ' that leads to its archive folder.
                    Dim folders As Dictionary(Of String, String) = GetExportedTimeperiodsUsingDictionary(servernode.Text & "-" & reportnode.Text, New List(Of String))
                    For Each periodnode As TreeNode In servernode.Nodes
                        ' A period with no folder in the history is skipped, and a folder is added
                        ' only once, even when several periods or servers lead to it.
                        If folders.ContainsKey(periodnode.Text) AndAlso Not archives.Contains(folders(periodnode.Text)) Then archives.Add(folders(periodnode.Text))
                    Next
                Next
            End If
        Next
        Return archives
    End Function

    ''' <summary>
    ''' Fills validreportlist with the CSV report names present in every folder that
    ''' GetComparedArchives returns. Names already in the list are not added again.
    ''' </summary>
    Public Sub ShowFilteredReports(ByRef validreportlist As List(Of String))

        Dim commonfilesacrossArchiveslist As New List(Of String)
        Dim commonfilelist As New List(Of String)

        Try

            commonfilelist.Clear()
            GetComparedArchives(commonfilelist)

            For Each archivename As String In commonfilelist
                ' First gathers the union of the CSV names across all the folders; each name is
                ' then tested against every folder.
                LoadCommonfiles(archivename, commonfilesacrossArchiveslist)

            Next


            For Each filename As String In commonfilesacrossArchiveslist
                Dim validatecount As Long = 0
                Dim isExists As Boolean = False
                Dim ListItem As New ListViewItem


                For Each archivename As String In commonfilelist
                    If HasComparedArchive(archivename, filename) Then
                        isExists = True
                        ' validatecount rises for each folder that has the file and falls for each
                        ' that lacks it. It can equal the folder count only when every folder has
                        ' it. For example, with 3 folders, finding the file in all 3 gives 3,
                        ' while finding it in 2 gives 2 - 1 = 1.
                        validatecount = validatecount + 1
                    Else
                        isExists = False
                        validatecount = validatecount - 1
                    End If
                Next

                ' isExists holds the result for the last folder only. Its test is covered by the
                ' count check, because a full count means the last folder had the file too.
                If isExists = True Then
                    If validatecount = commonfilelist.Count Then
                        If Not validreportlist.Contains(filename) Then
                            validreportlist.Add(filename)
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ShowFilteredReports")
        End Try

    End Sub


    ''' <summary>
    ''' Adds to grp the file names without extension of the .csv files in path, skipping names
    ''' already present. A missing folder adds nothing.
    ''' </summary>
    Public Sub LoadCommonfiles(ByVal path As String, ByRef grp As List(Of String))
        Dim commonfiles As String
        Try

            If (IO.Directory.Exists(path)) Then
                For Each commonfiles In IO.Directory.GetFiles(path, "*.csv")

                    If Not grp.Contains(IO.Path.GetFileNameWithoutExtension(commonfiles)) Then
                        grp.Add(IO.Path.GetFileNameWithoutExtension(commonfiles))

                    End If

                Next


            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "LoadCommonfiles")
        End Try
    End Sub


    ''' <summary>
    ''' Checking a reference archive loads its files and categories from the folder named by the
    ''' item's ImageKey, rebuilds the reference report tree and makes this the only checked archive.
    ''' </summary>
    Private Sub OnArchiveItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lstRefArchiveNameSelectionByArchives.ItemChecked
        Dim loadfiles As New List(Of String)
        Dim loadgroup As New List(Of String)
        Try
            'Shows selected files in details view
            If e.Item.Checked = True Then
                DatabaseHelper.LoadFiles(e.Item.ImageKey, loadfiles)

                LoadCategoriesFromCsvFolder(e.Item.ImageKey, loadgroup)
                ' If any of these four categories is present, the category tree loader is used.
                ' Any other set of categories is loaded by the flat per-category loader.
                If loadgroup.Contains("Permission") Or loadgroup.Contains("Domains") Or loadgroup.Contains("Shares and Resources") Or loadgroup.Contains("User and Groups") Then
                    ' trvRefNameSelByArchives must have a selected node. Otherwise the exception is logged
                    ' and the tree is not rebuilt.
                    LoadCategoryTree(loadgroup, loadfiles, Me.trvRefNameSelByArchives.SelectedNode.Text, trvReportlistRefSeleByArchives)

                Else
                    LoadTreeviewItemsByCategory(loadgroup, loadfiles, Me.trvRefNameSelByArchives.SelectedNode.Text, trvReportlistRefSeleByArchives)
                End If


                ' Unchecking the other items raises this handler again for each of them. Those
                ' calls see Checked set to False and only expand the tree.
                UncheckOtherItems(lstRefArchiveNameSelectionByArchives, e.Item)
            End If

            trvReportlistRefSeleByArchives.ExpandAll()

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "lstRefArchiveNameSelectionByArchives")
        End Try
    End Sub

    Private Sub OnReferenceItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs)
        ' Same rule as for lstvArchiveNameCompSelByArchives, but the reference is identified by
        ' ReferenceArchiveKey.
        If e.Item.Checked And e.Item.ImageKey = ReferenceArchiveKey Then
            e.Item.Checked = False
            e.Item.BackColor = Drawing.Color.Red
            e.Item.Selected = False
            MessageBox.Show("Please select archive(s) other than reference archive for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Stores the path in ItemToLoad for the dialog to use through DataCollectorObject, which is
    ''' this form. The dialog shows a marquee bar with no cancel button.
    ''' </summary>
    Private Sub LoadItemWithProgress(ByVal patha As String)

        ItemToLoad = patha
        Dim pno As New NTFSAuditorDomainScanner.frmProgressDialog
        pno.pbrProgress.Style = ProgressBarStyle.Marquee
        pno.cmdCancel.Visible = False

        _progressDialog = New NTFSAuditorDomainScanner.ProcessingDialog
        _progressDialog.ProgressDialog = pno
        _progressDialog.DataCollectorObject = Me
        _progressDialog.ShowCancelButton(False)
        _progressDialog.CancelButtonEnabled = False
        _progressDialog.ShowProgressBar(False)
        ' ShowDialog is modal, so this method returns only after the processing dialog has closed.
        _progressDialog.ShowDialog()


    End Sub


End Class
End Namespace
