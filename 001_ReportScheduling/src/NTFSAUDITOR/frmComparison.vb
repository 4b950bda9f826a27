' Compares one reference archive with one or more compared archives, report by report, and shows
' the added, deleted and modified records in a grid, with HTML export and print preview.
' CompareParmater supplies the reference folder, the compared folders, the report names and the
' export folder. Each report is read as <folder>\<report>.csv on both sides and passed to
' ComparisonEngine, with primary keys looked up by report category. Tree clicks, combo changes and
' tab changes go through CreateProcessingDialog, which stores an EventId and opens a modal
' ProcessingDialog with this form as its data collector; Prepare dispatches on that EventId and
' closes the dialog. Single-archive results are kept in comparisonResults and merged results in
' compareAllResults, while batch export writes one HTML file per report and archive pair into a
' timestamped folder until it is cancelled.
Imports System.Text
Imports NTFSAuditorCommon.mGlob
Imports ReportScheduling
Namespace NTFSAUDITOR
Public Class frmComparison


#Region "Declarations"
    ''' <summary>
    ''' Every WriteToLog call in this form passes this value as the source name, so log entries from
    ''' here can be told apart.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-frmComparison"
    ''' <summary>
    ''' Maps the display text shown in ComparedArchivesComboBox back to the archive folder path, and
    ''' maps "Compare all" to itself. Dictionary.Add throws on a repeated key, so two archives whose
    ''' formatted names match stop LoadAnalyzerwindow at the second one.
    ''' </summary>
    Public Itemdictionary As New Dictionary(Of String, String)
    ''' <summary>
    ''' Holds the result of one reference-to-archive comparison. LoadComparisonDetails fills it;
    ''' SetDatasource reads its tables by the names Added, Deleted and Modified, and
    ''' SetCompareResult reads them by position.
    ''' </summary>
    Private comparisonResults As New DataSet
    ''' <summary>
    ''' Holds the rows from every compared archive merged together, used whenever "Compare all" is
    ''' selected in the combo.
    ''' </summary>
    Private compareAllResults As New DataSet
    ''' <summary>
    ''' Everything the comparison reads comes from here, so it has to be set before the form loads
    ''' its tree and combo (PrcStart sets it before Show).
    ''' </summary>
    Private compareInputs As New ComparisonInputs
    Private compareParameterList As New List(Of ComparisonInputs)
    ''' <summary>
    ''' Declared WithEvents so that the dialog's cancel event reaches
    ''' objProcessingDlg_onReportCollectionCanceled. CreateProcessingDialog replaces it on every
    ''' call, and the progress and title calls in the loading methods go to whichever dialog is
    ''' current.
    ''' </summary>
    Private WithEvents objProcessingDlg As New NTFSAuditorDomainScanner.ProcessingDialog
    Private progressForm As New NTFSAuditorDomainScanner.frmProgressDialog()
    ''' <summary>
    ''' The timestamped folder created by ExportWithStatus; ExportInHTML_Allrecords builds every
    ''' batch file name from it. The ExportPath property reads and writes this same field.
    ''' </summary>
    Private exportFolderPath As String = String.Empty
    ''' <summary>
    ''' Chooses which branch Prepare runs: "Start", "LoadResults", "LoadComboresults" or "Export".
    ''' </summary>
    Private eventIdentifier As String = String.Empty
    ''' <summary>
    ''' Set by the dialog's cancel event and reset at the start of ExportWithStatus, which checks it
    ''' before comparing each archive.
    ''' </summary>
    Private cancelledFlag As Boolean = False
    ''' <summary>
    ''' Name of the report leaf last clicked in the tree. When it is not empty, LoadComboresults
    ''' uses it instead of the tree's SelectedNode text.
    ''' </summary>
    Private absoluteNodeText As String = String.Empty
#End Region


#Region "Properties"

    ''' <summary>
    ''' Set by ReportsTreeView_NodeMouseClick before it opens the loading dialog, so the report
    ''' choice survives until Prepare runs LoadComboresults.
    ''' </summary>
    Public Property AbsoluteNode() As String
        Get
            Return absoluteNodeText
        End Get
        Set(value As String)
            absoluteNodeText = value
        End Set
    End Property
    Public Property Cancelled() As Boolean
        Get
            Return cancelledFlag
        End Get
        Set(value As Boolean)
            cancelledFlag = value
        End Set
    End Property
    Public Property EventId() As String
        Get
            Return eventIdentifier
        End Get
        Set(value As String)
            eventIdentifier = value
        End Set
    End Property
    Public Property ExportPath() As String
        Get
            Return exportFolderPath
        End Get
        Set(value As String)
            exportFolderPath = value
        End Set
    End Property
    ''' <summary>
    ''' Read by LoadAnalyzerwindow, LoadCompareAllDetails, the export methods and the HTML writers;
    ''' replacing it after load does not rebuild the tree or combo.
    ''' </summary>
    Public Property CompareParmater() As ComparisonInputs
        Get
            Return compareInputs
        End Get
        Set(value As ComparisonInputs)
            compareInputs = value
        End Set
    End Property
    Public Property ReportCompareParameters() As List(Of ComparisonInputs)
        Get
            Return compareParameterList
        End Get
        Set(value As List(Of ComparisonInputs))
            compareParameterList = value
        End Set
    End Property
#End Region

#Region "showdialogProcessingwindow"
    ''' <summary>
    ''' EventId is stored before ShowDialog because the modal dialog blocks here, and Prepare later
    ''' reads EventId to pick its work. Prepare closes the dialog in its Finally block, which lets
    ''' ShowDialog return. The visible flag only sets cmdCancel on the new progress form before that
    ''' form is handed to the dialog.
    ''' </summary>
    Private Sub CreateProcessingDialog(ByVal EventIdentifier As String, Optional ByVal visible As Boolean = False)
        EventId = EventIdentifier
        Dim objForm As New NTFSAuditorDomainScanner.frmProgressDialog()
        objForm.cmdCancel.Visible = visible
        objProcessingDlg = New NTFSAuditorDomainScanner.ProcessingDialog()
        objProcessingDlg.ProgressDialog = objForm
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowDialog()
    End Sub
#End Region
#Region "Prepare"
    ''' <summary>
    ''' An EventId that matches no case does no work, but the title still changes and the dialog
    ''' still closes. Any exception is logged rather than rethrown, and the Finally block closes the
    ''' dialog so the caller of ShowDialog is released.
    ''' </summary>
    Public Sub Prepare()
        Try
            objProcessingDlg.SetTitle("Loading...")

            Select Case EventId

                Case "Start"
                    LoadDetails()
                Case "LoadResults"
                    SetDatasource()
                Case "LoadComboresults"
                    LoadComboresults()
                Case "Export"
                    ExportWithStatus()

            End Select
            objProcessingDlg.SetTitle("Closing...")

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
        Finally
            objProcessingDlg.CloseDialog()
        End Try
    End Sub

#End Region
#Region "LoadDetails"
    ''' <summary>
    ''' Runs for the "Start" event. After the tree and combo are filled, a visible form selects the
    ''' first grandchild leaf of the tree and the first compared archive. A tree with fewer than
    ''' three levels makes the indexing throw, and the exception is logged by Prepare.
    ''' </summary>
    Public Function LoadDetails() As Boolean
        LoadAnalyzerwindow()
        If (Me.Visible = True) Then
            ReportsTreeView.SelectedNode = ReportsTreeView.Nodes(0).Nodes(0).Nodes(0)
            ComparedArchivesComboBox.SelectedIndex = 0
        End If

    End Function
#End Region

#Region "CompareParam"
    ''' <summary>
    ''' Opens a separate frmComparison as an MDI child of MainForm and leaves this instance
    ''' unchanged. The inputs are assigned before Show so that load-time code in the new form can
    ''' already see them.
    ''' </summary>
    Public Sub PrcStart(ByVal objInputs As ComparisonInputs)
        Dim objfrmnew As New frmComparison
        objfrmnew.MdiParent = My.Forms.MainForm
        objfrmnew.CompareParmater = objInputs
        objfrmnew.Show()
    End Sub
#End Region
#Region "LoadTreevieweItems"

    ''' <summary>
    ''' Builds a three-level tree: a blue root, one node per category returned by
    ''' GetRootCategoryForStandardReports, and one leaf per report under its category. Categories
    ''' are keyed "ArchiveNamesSubNodes"+category and reports "ArchiveNamesSubNodes1"+report, and
    ''' ContainsKey skips repeats. For example, reports A and B that are both in category X give one
    ''' X node with leaves A and B. A Nothing list leaves the tree cleared with no root.
    ''' </summary>
    Private Sub LoadTreeviewItemsprev(ByVal Itemdata As List(Of String), ByVal rootname As String, ByVal tr As TreeView)

        Try
            tr.Nodes.Clear()
            If Not Itemdata Is Nothing Then
                tr.Nodes.Add("ArchiveNamesRootNode", rootname)
                tr.Nodes("ArchiveNamesRootNode").ForeColor = Color.Blue
                For Each Report In Itemdata
                    Dim strcategory As String = String.Empty
                    DatabaseHelper.GetRootCategoryForStandardReports(Report, strcategory)
                    If Not tr.Nodes("ArchiveNamesRootNode").Nodes.ContainsKey("ArchiveNamesSubNodes" + strcategory) Then
                        tr.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" + strcategory, strcategory)
                        If Not tr.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strcategory).Nodes.ContainsKey("ArchiveNamesSubNodes1" + Report) Then
                            tr.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strcategory).Nodes.Add("ArchiveNamesSubNodes1" + Report, Report)
                        End If
                    Else
                        If Not tr.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strcategory).Nodes.ContainsKey("ArchiveNamesSubNodes1" + Report) Then
                            tr.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strcategory).Nodes.Add("ArchiveNamesSubNodes1" + Report, Report)
                        End If
                    End If
                Next

            End If
            tr.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItemsprev")
        End Try
    End Sub
#End Region

#Region "LoadComparisonDetails"

    ''' <summary>
    ''' Compares the reference CSV of one report against the same report in each compared archive
    ''' and merges the outcomes into Resultable. For reference folder Ref, report R and archives P
    ''' and Q, it reads Ref\R.csv against P\R.csv and then against Q\R.csv, and the progress bar
    ''' advances once per archive.
    ''' </summary>
    Private Sub LoadCompareAllDetails(ByVal Selectedreport As String, ByRef Resultable As DataSet)
        Dim rowcount As Long
        Dim evt As New Object
        Dim referencearchivepath As String = CompareParmater.ReferenceArchive + "\" + Selectedreport + ".csv"
        rowcount = 0
        Try
            objProcessingDlg.SetTitle("Loading...")
            objProcessingDlg.SetReportDescription("Loading details of:" + Selectedreport)
            objProcessingDlg.SetMaxProgressBarValue(CompareParmater.CompareArchive.Count)

            ' Removing the old tables resets the merge, so results from a previously selected
            ' report do not carry over into this one.
            Resultable.Tables.Clear()

            For Each item In CompareParmater.CompareArchive
                Dim primarykeys As New List(Of String)
                Dim catname As String = String.Empty

                objProcessingDlg.SetReportItemDescription("Comparing:" + DatabaseHelper.GetArchiveFormatDetails(item))
                ' The category, and therefore the key list, depends only on the report, so each
                ' pass of the loop looks up the same keys.
                DatabaseHelper.GetRootCategoryForStandardReports(Selectedreport, catname)
                GetPrimayKeyList(catname, primarykeys)
                Dim objdataset As New DataSet
                objdataset.Clear()
                Dim comparearchivepath As String = item + "\" + Selectedreport + ".csv"
                ComparisonEngine.CompareGivenInputs(Selectedreport, referencearchivepath, comparearchivepath, primarykeys, CurrentPath("", False), objdataset, "Shares")
                ' The comparison is read back from ComparisonEngine.ComparedDataset and not from
                ' the dataset that was passed in, so objdataset takes whatever the engine kept
                ' after the call.
                objdataset = ComparisonEngine.ComparedDataset
                ' Placeholder rows are stripped before the merge; otherwise each archive with no
                ' changes would add its own "No data is available" row to the combined tables.
                MakeEmptyRowDataset(objdataset)
                ' Merge matches tables by name, so each archive's Added, Deleted and Modified rows
                ' gather in the table of the same name in Resultable.
                Resultable.Merge(objdataset)

                rowcount = rowcount + 1
                objProcessingDlg.SetProgress(rowcount, CompareParmater.CompareArchive.Count)
            Next
            ' Binds the first table at once; the tab handler called next passes a fresh EventArgs,
            ' which runs SetDatasource inside the current dialog and rebinds to the table for the
            ' selected tab.
            Me.ResultsGrid.DataSource = Resultable.Tables(0)
            CategoryTabControl_SelectedIndexChanged(evt, New EventArgs)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadCompareAllDetails")
        End Try
    End Sub
#End Region

#Region "LoadCompareDetails"

    ''' <summary>
    ''' Compares a single pair of folders for one report and leaves the result in comparisonResults,
    ''' then lets SetDatasource show the table for the current tab. The progress bar is a single
    ''' step, set to 1 of 1 once the comparison has finished.
    ''' </summary>
    Private Sub LoadComparisonDetails(ByVal Selectedreport As String, ByVal rReferenceArchive As String, ByVal rCompareArchive As String)
        Dim evt As New Object
        Dim primarykeys As New List(Of String)
        Dim catname As String = String.Empty

        Try

            objProcessingDlg.SetTitle("Loading...")
            objProcessingDlg.SetReportDescription("Loading details of:" + Selectedreport)
            objProcessingDlg.SetMaxProgressBarValue(1)
            ' Both the rows and the tables are removed, because SetDatasource checks for tables by
            ' name and a stale table from an earlier report would otherwise still be found.
            comparisonResults.Clear()
            comparisonResults.Tables.Clear()
            DatabaseHelper.GetRootCategoryForStandardReports(Selectedreport, catname)
            GetPrimayKeyList(catname, primarykeys)

            Dim referencearchivepath As String = rReferenceArchive + "\" + Selectedreport + ".csv"
            Dim comparearchivepath As String = rCompareArchive + "\" + Selectedreport + ".csv"

            ComparisonEngine.CompareGivenInputs(Selectedreport, referencearchivepath, comparearchivepath, primarykeys, CurrentPath("", False), comparisonResults, "Shares")
            CategoryTabControl_SelectedIndexChanged(evt, New EventArgs)
            objProcessingDlg.SetProgress(1, 1)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadComparisonDetails")
        End Try
    End Sub
#End Region
#Region "LoadAnalyzerwindow"
    ''' <summary>
    ''' Fills the report tree, the reference archive box and the compared-archive combo from
    ''' CompareParmater. The dictionary and combo are cleared first, so a repeated load does not hit
    ''' duplicate keys in Itemdictionary.Add.
    ''' </summary>
    Public Sub LoadAnalyzerwindow()
        Try
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.SetTitle("Loading...")
            objProcessingDlg.SetReportDescription("Loading comparison details")
            Itemdictionary.Clear()
            ComparedArchivesComboBox.Items.Clear()
            CategoryTabControl.SelectedTab = AddedTab
            DatabaseHelper.LoadTreeviewItemsResultWindowCompareresults(CompareParmater.Absolutereports, "Report list", ReportsTreeView)
            Me.ReferenceArchiveTextBox.Text = DatabaseHelper.GetArchiveFormatDetails(CompareParmater.ReferenceArchive)
            ' The text box shows the formatted name, while Tag keeps the raw folder path that the
            ' comparison and export code build file paths from.
            Me.ReferenceArchiveTextBox.Tag = CompareParmater.ReferenceArchive

            Dim compareditemName As String
            For Each comparedreportname In CompareParmater.CompareArchive
                compareditemName = String.Empty
                compareditemName = DatabaseHelper.GetArchiveFormatDetails(comparedreportname)
                ComparedArchivesComboBox.Items.Add(compareditemName)
                Itemdictionary.Add(compareditemName, comparedreportname)
            Next
            Dim comparedArchiveCount As Integer = CompareParmater.CompareArchive.Count
            ' The condition reduces to a count above one: one archive gives no "Compare all"
            ' entry, and three archives give three entries plus "Compare all".
            If (comparedArchiveCount >= 1 And comparedArchiveCount <> 1) Then
                ComparedArchivesComboBox.Items.Add("Compare all")
                Itemdictionary.Add("Compare all", "Compare all")
            End If
            ReportsTreeView.SelectedNode = ReportsTreeView.Nodes(0).Nodes(0).Nodes(0)
            If ComparedArchivesComboBox.Items.Count > 0 Then
                ' Changing the selection raises cmbComparedArchives_SelectedValueChanged, which
                ' opens another dialog to load the first archive's results.
                ComparedArchivesComboBox.SelectedItem = ComparedArchivesComboBox.Items(0)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAnalyzerwindow")
        End Try
    End Sub
#End Region

#Region "LoadComboresults"
    ''' <summary>
    ''' Chooses between single-archive and merged comparison from the combo text. If nothing is
    ''' selected, the "Compare all" test is false and the single-archive branch runs;
    ''' TranslateComparedArchive then yields an empty string.
    ''' </summary>
    Public Sub LoadComboresults()
        Try
            ResultsGrid.DataSource = Nothing
            If Not (ComparedArchivesComboBox.SelectedItem = "Compare all") Then
                If String.IsNullOrEmpty(AbsoluteNode) Then
                    ' AbsoluteNode holds the last clicked report leaf, which may differ from
                    ' SelectedNode after the tree is rebuilt or reselected; the tree selection is
                    ' used only when no leaf has been clicked yet.
                    LoadComparisonDetails(ReportsTreeView.SelectedNode.Text, Me.ReferenceArchiveTextBox.Tag, TranslateComparedArchive)
                Else
                    LoadComparisonDetails(AbsoluteNode, Me.ReferenceArchiveTextBox.Tag, TranslateComparedArchive)
                End If

            Else
                If String.IsNullOrEmpty(AbsoluteNode) Then

                    LoadCompareAllDetails(ReportsTreeView.SelectedNode.Text, compareAllResults)
                Else
                    LoadCompareAllDetails(AbsoluteNode, compareAllResults)

                End If
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadComboresults")
        End Try
    End Sub
#End Region

#Region "StartComparison"
    ''' <summary>
    ''' Uses the archive currently chosen in the combo and the report named by the first child of
    ''' the tree's first root node. Unlike LoadComboresults, it does not consult AbsoluteNode.
    ''' </summary>
    Public Sub StartComparison()
        LoadComparisonDetails(ReportsTreeView.Nodes(0).Nodes(0).Text, Me.ReferenceArchiveTextBox.Tag, TranslateComparedArchive)
    End Sub
#End Region


#Region "StartCompareall"
    ''' <summary>
    ''' Same report choice as StartComparison, but merges the results of all compared archives into
    ''' compareAllResults.
    ''' </summary>
    Public Sub StartCompareall()
        LoadCompareAllDetails(ReportsTreeView.Nodes(0).Nodes(0).Text, compareAllResults)

    End Sub
#End Region
#Region "TranslateComparedArchive"

    ''' <summary>
    ''' Turns the combo's display text back into a folder path through Itemdictionary. An unknown
    ''' key returns an empty string. With no selection, ToString throws; the exception is logged and
    ''' the empty string is returned. "Compare all" comes back unchanged, and the export code tests
    ''' for that value.
    ''' </summary>
    Private Function TranslateComparedArchive() As String
        Dim comparedarchive As String = String.Empty
        Try
            Itemdictionary.TryGetValue(ComparedArchivesComboBox.SelectedItem.ToString, comparedarchive)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TranslateComparedArchive")
        End Try
        Return comparedarchive
    End Function
#End Region

#Region "CategoryTabControl_SelectedIndexChanged"
    ''' <summary>
    ''' EventArgs compares by reference, so a fresh EventArgs never equals EventArgs.Empty. Internal
    ''' callers pass New EventArgs and reach SetDatasource directly inside the dialog that is
    ''' already open; only a call carrying EventArgs.Empty opens a new dialog for the "LoadResults"
    ''' event.
    ''' </summary>
    Private Sub CategoryTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CategoryTabControl.SelectedIndexChanged
        If e.Equals(EventArgs.Empty) Then

            CreateProcessingDialog("LoadResults")
        Else

            SetDatasource()
        End If
    End Sub
#End Region

#Region "SetCompareResult"
    ''' <summary>
    ''' Returns the result table for the selected tab so it can be printed: position 0 for Added, 1
    ''' for Deleted and 2 for Modified. Placeholder rows are removed first. An unrecognised tab text
    ''' returns the new empty table. A missing table position throws, and the exception is logged,
    ''' which also returns the empty table.
    ''' </summary>
    Public Function SetCompareResult() As DataTable
        Dim resultTable As New DataTable
        Try
            resultTable.Clear()
            If Not (ComparedArchivesComboBox.SelectedItem = "Compare all") Then
                If (CategoryTabControl.SelectedTab.Text = "Added records") Then
                    LoadEmptyRow(comparisonResults.Tables(0))
                    resultTable = comparisonResults.Tables(0)
                ElseIf (CategoryTabControl.SelectedTab.Text = "Deleted records") Then
                    LoadEmptyRow(comparisonResults.Tables(1))
                    resultTable = comparisonResults.Tables(1)
                ElseIf (CategoryTabControl.SelectedTab.Text = "Modified records") Then
                    LoadEmptyRow(comparisonResults.Tables(2))
                    resultTable = comparisonResults.Tables(2)
                End If

            Else
                MakeEmptyRowDataset(compareAllResults)
                If (CategoryTabControl.SelectedTab.Text = "Added records") Then
                    resultTable = compareAllResults.Tables(0)
                ElseIf (CategoryTabControl.SelectedTab.Text = "Deleted records") Then
                    resultTable = compareAllResults.Tables(1)
                ElseIf (CategoryTabControl.SelectedTab.Text = "Modified records") Then
                    resultTable = compareAllResults.Tables(2)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetCompareResult")
        End Try
        Return resultTable
    End Function
#End Region
#Region "SetDatasource"

    ''' <summary>
    ''' Binds the grid to the result table named after the selected tab. The grid is unbound and
    ''' refreshed first so that columns from the previous table do not remain.
    ''' </summary>
    Public Sub SetDatasource()
        Try
            Dim comparecol As DataGridViewColumn

            Me.ResultsGrid.DataSource = Nothing
            ResultsGrid.Refresh()
            objProcessingDlg.SetReportDescription("Loading compared results")
            objProcessingDlg.SetMaxProgressBarValue(1)
            If Not (ComparedArchivesComboBox.SelectedItem = "Compare all") Then
                If (CategoryTabControl.SelectedTab.Text = "Added records") Then
                    ' Binding happens only when the engine produced a table of that name;
                    ' otherwise the grid stays empty and the no-items panel is shown below.
                    If (comparisonResults.Tables.Contains("Added")) Then
                        LoadEmptyRow(comparisonResults.Tables("Added"))
                        Me.ResultsGrid.DataSource = comparisonResults.Tables("Added")
                    End If


                ElseIf (CategoryTabControl.SelectedTab.Text = "Deleted records") Then
                    If (comparisonResults.Tables.Contains("Deleted")) Then
                        LoadEmptyRow(comparisonResults.Tables("Deleted"))
                        Me.ResultsGrid.DataSource = comparisonResults.Tables("Deleted")
                    End If
                ElseIf (CategoryTabControl.SelectedTab.Text = "Modified records") Then
                    If (comparisonResults.Tables.Contains("Modified")) Then
                        LoadEmptyRow(comparisonResults.Tables("Modified"))
                        Me.ResultsGrid.DataSource = comparisonResults.Tables("Modified")

                    End If
                    ' HighlightModifiedValues compares rows in adjacent pairs, so sorting by a
                    ' column would split the pairs; column sorting is turned off before
                    ' highlighting.
                    For Each comparecol In ResultsGrid.Columns
                        comparecol.SortMode = DataGridViewColumnSortMode.NotSortable
                    Next
                    HighlightModifiedValues()
                End If
                objProcessingDlg.SetProgress(1, 1)
            Else
                ' For merged results, placeholders are detected in the second column by
                ' LoadEmptyRowCompareAll, applied across the whole dataset.
                MakeEmptyRowDataset(compareAllResults)
                If (CategoryTabControl.SelectedTab.Text = "Added records") Then
                    Me.ResultsGrid.DataSource = compareAllResults.Tables("Added")
                ElseIf (CategoryTabControl.SelectedTab.Text = "Deleted records") Then
                    Me.ResultsGrid.DataSource = compareAllResults.Tables("Deleted")
                ElseIf (CategoryTabControl.SelectedTab.Text = "Modified records") Then
                    Me.ResultsGrid.DataSource = compareAllResults.Tables("Modified")
                    HighlightModifiedValues()
                End If
                objProcessingDlg.SetProgress(1, 1)
            End If
            ' Shows NoItemPanel over the grid when nothing is bound or the bound table has no
            ' rows.
            If ResultsGrid.RowCount <= 0 Then
                NoItemPanel.BringToFront()
            Else
                NoItemPanel.SendToBack()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetDatasource")
        End Try
    End Sub
#End Region

#Region "LoadEmptyRow"
    ''' <summary>
    ''' Removes a lone placeholder row whose first cell reads "No data is available", so a table
    ''' with no real changes shows as empty. A table of two or more rows is left as it is, even if
    ''' one row holds that text. The table is changed in place, so the placeholder is also gone for
    ''' every later reader of the same table.
    ''' </summary>
    Private Sub LoadEmptyRow(ByRef dt As DataTable)
        Try
            If Not dt Is Nothing Then
                If dt.Rows.Count = 1 Then
                    If dt.Rows(0)(0).ToString = "No data is available" Then
                        dt.Rows.RemoveAt(0)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEmptyRow")
        End Try
    End Sub
#End Region
#Region "LoadEmptyRowCompareAll"
    ''' <summary>
    ''' Same test as LoadEmptyRow, but on the second cell. A one-row table with only one column
    ''' makes the index throw, and the exception is logged.
    ''' </summary>
    Private Sub LoadEmptyRowCompareAll(ByRef dt As DataTable)
        Try
            If Not dt Is Nothing Then
                If dt.Rows.Count = 1 Then
                    If dt.Rows(0)(1).ToString = "No data is available" Then
                        dt.Rows.RemoveAt(0)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEmptyRowCompareAll")
        End Try
    End Sub
#End Region

#Region "MakeEmptyRowDataset"

    ''' <summary>
    ''' Applies the second-cell placeholder test to every table of the dataset; a Nothing dataset is
    ''' ignored.
    ''' </summary>
    Private Sub MakeEmptyRowDataset(ByRef ds As DataSet)
        Dim currenttable As DataTable
        Try
            If Not ds Is Nothing Then
                For Each currenttable In ds.Tables
                    LoadEmptyRowCompareAll(currenttable)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEmptyRowDataset")
        End Try
    End Sub
#End Region
#Region "ReportsTreeView_NodeMouseClick"
    ''' <summary>
    ''' The root is recognised by its name. A category node is recognised because its name is
    ''' "ArchiveNamesSubNodes" followed by its own text, which is how LoadTreeviewItemsprev keys
    ''' categories. For example, category X named ArchiveNamesSubNodesX shows the cover panel, while
    ''' report A named ArchiveNamesSubNodes1A loads its comparison.
    ''' </summary>
    Private Sub ReportsTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ReportsTreeView.NodeMouseClick
        Dim chksubnode As Boolean = e.Node.Name <> "ArchiveNamesRootNode"
        If chksubnode And e.Node.Name <> "ArchiveNamesSubNodes" + e.Node.Text Then
            ExportOptions(True)
            ' Stored before the dialog opens, because LoadComboresults reads AbsoluteNode when
            ' Prepare runs.
            AbsoluteNode = e.Node.Text
            Me.CoverPanel.SendToBack()
            Me.ResultsGrid.DataSource = Nothing
            CreateProcessingDialog("LoadComboresults")
        Else
            Me.CoverPanel.BringToFront()
            ExportOptions(False)
        End If
    End Sub
#End Region

#Region "ExportOptions"
    ''' <summary>
    ''' Export and print are switched together; both are enabled only while a report leaf is
    ''' selected.
    ''' </summary>
    Public Sub ExportOptions(ByVal state As Boolean)
        Me.ExportButton.Enabled = state
        Me.PrintButton.Enabled = state
    End Sub
#End Region
#Region "New"

    ''' <summary>
    ''' InitializeComponent must run before any member here touches the grid, tree, combo or tab
    ''' controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

    End Sub
#End Region
#Region "Form_Load"
    Private Sub frmComparison_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
#End Region


#Region "GetPrimayKeyList"
    ''' <summary>
    ''' Reads up to seven key column names for a report from tblPrimaryKeyList in the Archive.src
    ''' database. Callers pass the report's root category, so keys are shared by every report in
    ''' that category. For Key1 "Path", Key2 empty and Key3 "Account", the list becomes Path,
    ''' Account in that order. No matching row leaves the list empty, because it is cleared at the
    ''' start.
    ''' </summary>
    Private Sub GetPrimayKeyList(ByVal strReportname As String, ByRef arryKey As List(Of String))
        Dim oCon As Object = Nothing
        Dim oRs As Object = Nothing
        Dim strSql As String = String.Empty

        Try
            arryKey.Clear()
            oCon = CreateObject("ADODB.Connection")
            oRs = CreateObject("ADODB.Recordset")

            If NTFSAuditorCommon.mGlob.OpenConnection(oCon, CurrentPath("Archive.src", True)) Then
                ' The name passes through mGlob.Quotes before it is joined into the SQL text.
                strSql = "Select * from [tblPrimaryKeyList] where [Report Name]=" & NTFSAuditorCommon.mGlob.Quotes(strReportname)

                If NTFSAuditorCommon.mGlob.OpenRecordSet(oRs, strSql, oCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    ' Only the first matching row is read; further rows with the same report name
                    ' are ignored.
                    If Not oRs.Eof Then
                        For i As Integer = 1 To 7
                            If oRs("Key" & i).value <> "" Then
                                arryKey.Add(oRs("Key" & i).value)
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetPrimayKeyList")
        Finally
            ' The Finally block closes the recordset and the connection whether or not opening
            ' succeeded, including after a logged exception.
            NTFSAuditorCommon.mGlob.CloseRecordset(oRs, True)
            NTFSAuditorCommon.mGlob.CloseConnection(oCon)
            If Not oCon Is Nothing Then oCon = Nothing
            If Not oRs Is Nothing Then oRs = Nothing
        End Try

    End Sub
#End Region

#Region "FormatComparedPath"
    ''' <summary>
    ''' Formats the first column of the first three tables. A dataset with fewer tables throws at
    ''' the first missing position, which is logged after the earlier tables have already been
    ''' changed.
    ''' </summary>
    Public Sub FormatComparedPath(ByRef ResultantDataset As DataSet)
        Dim i As Integer
        Try

            If Not ResultantDataset Is Nothing Then
                For i = 0 To 2
                    StorePathOnly(ResultantDataset.Tables(i))
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FormatComparedPath")
        End Try
    End Sub
#End Region

#Region "StorePathOnly"
    ''' <summary>
    ''' Replaces the first cell of every row with the formatted archive text from
    ''' GetArchiveFormatDetails, changing the table in place.
    ''' </summary>
    Public Sub StorePathOnly(ByRef Currenttable As DataTable)
        Dim templine As DataRow
        Dim Pathonly As String

        Try
            If Not Currenttable Is Nothing Then
                If (Currenttable.Rows.Count >= 1) Then
                    For Each templine In Currenttable.Rows
                        Pathonly = String.Empty
                        Pathonly = templine(0).ToString
                        DatabaseHelper.GetArchiveFormatDetails(Pathonly)
                        templine(0) = DatabaseHelper.GetArchiveFormatDetails(Pathonly)
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "StorePathOnly")
        End Try
    End Sub
#End Region

#Region "PreviewinHTML"
    ''' <summary>
    ''' Builds in memory the same HTML layout that ExportInHtml writes to disk, taken from the given
    ''' grid, and returns it through outputstring. Any exception is swallowed, and outputstring then
    ''' keeps the value it had before the call.
    ''' </summary>
    Public Function PreviewinHTML(ByVal dgComparedresult As DataGridView, ByRef outputstring As String) As Boolean
        Dim ReferenceArchivename As String = String.Empty
        Dim ComparedArchivename As String = String.Empty
        Dim CompArchinves As String = String.Empty
        Dim CompArch As String = String.Empty
        Dim CompArchiveList As String = String.Empty

        Dim i As Integer
        Dim j As Integer
        Dim objstrbuild As StringBuilder
        objstrbuild = New StringBuilder
        Try
            objstrbuild.Append("<HTML>").Append("<HEAD><TITLE>Testreport</TITLE></HEAD>").Append("<BODY>").Append("<TABLE width=100%>")

            objstrbuild.Append("<tr>").Append("<td align=left><B>NTFS Security Auditor" + Space(1) + "v7.4</B></td>").Append("<td align=right>" + Date.Now + "</td><br>").Append("</tr>")

            objstrbuild.Append("<Tr ><Td Colspan='3'><Hr/></Td></Tr>").Append("<tr ><td  VAlign='Top'><b>Report Name:&nbsp</b>" + "Testreport" + "</td></tr>")



            ' An archive is shown as its last path segment followed by its parent in brackets; for
            ' example C:\Arch\Run1 becomes Run1(C:\Arch).
            ReferenceArchivename = System.IO.Path.GetFileName(Me.ReferenceArchiveTextBox.Tag)
            ReferenceArchivename = ReferenceArchivename + "(" + System.IO.Path.GetDirectoryName(Me.ReferenceArchiveTextBox.Tag) + ")"

            If (TranslateComparedArchive <> "Compare all") Then
                ComparedArchivename = System.IO.Path.GetFileName(TranslateComparedArchive)
                ComparedArchivename = ComparedArchivename + "(" + System.IO.Path.GetDirectoryName(TranslateComparedArchive) + ")"
            Else
                ' With "Compare all", each compared archive is formatted the same way, and the
                ' entries are joined with a carriage return followed by CRLF.
                For Each comarch In CompareParmater.CompareArchive

                    CompArch = comarch
                    CompArchinves = System.IO.Path.GetFileName(CompArch)
                    CompArchinves = CompArchinves + "(" + System.IO.Path.GetDirectoryName(CompArch) + ")" + vbCr
                    CompArchiveList = CompArchiveList + CompArchinves
                    CompArchiveList = CompArchiveList + vbCrLf
                Next
                ComparedArchivename = CompArchiveList
            End If
            ' Archive names, headers and cell values go through HtmlEncode, so characters such as
            ' < or & in paths or data are not read as markup.
            objstrbuild.Append("<tr ><td  VAlign='Top'><b>Reference archive&nbsp</b>" + System.Net.WebUtility.HtmlEncode(ReferenceArchivename) + "</td></tr>")
            objstrbuild.Append("<tr><td  VAlign='Top'><b>Compared archive(s)&nbsp</b>" + System.Net.WebUtility.HtmlEncode(ComparedArchivename) + "</td></tr>")
            objstrbuild.Append("<Tr ><Td Colspan='3'><Hr/></Td></Tr>")

            objstrbuild.Append("<TABLE border=1 width=100%>")
            objstrbuild.Append("<tr>")
            For j = 0 To dgComparedresult.Columns.Count - 1
                objstrbuild.Append("<th align=left style=background-color:darkgray><b>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(dgComparedresult.Columns(j).HeaderCell.Value)) & "</b></th>")
            Next
            objstrbuild.Append("</tr>")

            ' An empty grid gives a single "No changes were found" row under the headers, instead
            ' of a header-only table.
            If (dgComparedresult.Rows.Count < 1) Then
                objstrbuild.Append("<tr height=1>").Append("<td>No changes were found</td>").Append("</tr>")
            ElseIf (dgComparedresult.Rows.Count > 0) Then
                For i = 0 To dgComparedresult.Rows.Count - 1
                    objstrbuild.Append("<tr height=1>")
                    For j = 0 To dgComparedresult.Columns.Count - 1
                        objstrbuild.Append("<td>" & System.Net.WebUtility.HtmlEncode(dgComparedresult.Rows(i).Cells(j).Value.ToString) & "</td>")
                    Next
                    objstrbuild.Append("</tr>")
                Next
            End If
            objstrbuild.Append("</TABLE>").Append("</Table>").Append("</BODY>").Append("</HTML>")
            outputstring = objstrbuild.ToString
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "PrintPreviewSource"
    ''' <summary>
    ''' Writes the current grid to HTML in a new timestamped folder under the export path, then
    ''' loads that file into a WebBrowser placed on this form. The print preview opens from
    ''' oBrowser_DocumentCompleted once loading ends. If the export fails, the file path stays
    ''' empty, New Uri throws, and the exception is logged.
    ''' </summary>
    Private Sub PrintPreviewSource()
        Dim outputhtmlfile As String
        Dim exportpath As String = String.Empty
        outputhtmlfile = String.Empty
        Try
            exportpath = ExportWindowPath(False)
            ExportInHtml(exportpath, False, outputhtmlfile)

            Dim oBrowser As New Windows.Forms.WebBrowser

            AddHandler oBrowser.DocumentCompleted, AddressOf oBrowser_DocumentCompleted
            oBrowser.Url = New Uri(outputhtmlfile)
            oBrowser.Parent = Me ' this is control container
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PrintPreviewSource")
        End Try
    End Sub
#End Region

#Region "ExportWindowPath"
    ''' <summary>
    ''' With showwindow set, returns the full file path chosen in the export dialog:
    ''' &lt;folder&gt;[\&lt;timestamp&gt;]\&lt;name&gt;.html, or Nothing when the dialog is not
    ''' confirmed with OK. Without the window, it returns only a new timestamped folder under the
    ''' Export path, and ExportInHtml adds the report file name itself. Exceptions are swallowed,
    ''' and whatever path was built so far is returned.
    ''' </summary>
    Public Function ExportWindowPath(ByVal showwindow As Boolean) As String
        Dim exportpath As String = String.Empty
        Dim output As DialogResult
        Dim ObjExportview As New CustomView
        Try
            If showwindow = True Then
                ObjExportview.ExportPathBox.Text = CurrentPath("Export", True)
                ObjExportview.FileNameBox.Text = ReportsTreeView.SelectedNode.Text
                output = ObjExportview.ShowDialog
                If (output = DialogResult.OK) Then
                    If (ObjExportview.TimestampedExportCheck.CheckState = CheckState.Checked) Then
                        exportpath = ObjExportview.ExportPathBox.Text
                        exportpath = MakeTimeStampedSubfolder(exportpath)
                    Else
                        exportpath = ObjExportview.ExportPathBox.Text
                    End If
                    exportpath = exportpath + "\" + ObjExportview.FileNameBox.Text + ".html"
                Else
                    exportpath = Nothing
                    Return exportpath
                End If
            Else
                exportpath = CurrentPath("Export", True)
                exportpath = MakeTimeStampedSubfolder(exportpath)
            End If
        Catch ex As Exception

        End Try
        Return exportpath
    End Function
#End Region

#Region "ExportInHtml"
    ''' <summary>
    ''' Writes the grid as currently bound, with its headers and cell text but without colours, to
    ''' an HTML file. In interactive mode Userexportpath is already the file path; otherwise it is a
    ''' folder, and &lt;report&gt;.Html is appended. exportedpath is set only after the file has
    ''' been closed, so it stays empty when writing fails.
    ''' </summary>
    Public Function ExportInHtml(ByVal Userexportpath As String, ByVal isinteractiveexport As Boolean, ByRef exportedpath As String) As Boolean
        Dim objfile As Integer
        Dim HtmlFile As String = String.Empty
        Dim ReferenceArchivename As String = String.Empty
        Dim ComparedArchivename As String = String.Empty
        Dim CompArchinves As String = String.Empty
        Dim CompArch As String = String.Empty
        Dim CompArchiveList As String = String.Empty

        Dim i As Integer
        Dim j As Integer
        exportedpath = String.Empty
        Try
            ' FreeFile gives a file number that is not in use; the number is closed on both the
            ' success path and the exception path, so it is released after each call.
            objfile = FreeFile()

            If Not isinteractiveexport Then
                HtmlFile = Userexportpath + "\" + ReportsTreeView.SelectedNode.Text & ".Html"
            Else
                HtmlFile = Userexportpath
            End If

            FileOpen(objfile, HtmlFile, OpenMode.Output)

            PrintLine(objfile, "<HTML>")
            PrintLine(objfile, "<HEAD><TITLE>" + System.Net.WebUtility.HtmlEncode(ReportsTreeView.SelectedNode.Text) + "</TITLE></HEAD>")
            PrintLine(objfile, "<BODY>")
            PrintLine(objfile, "<TABLE width=100%>")
            PrintLine(objfile, "<tr>")

            PrintLine(objfile, "<td align=left><B>" & "NTFS Security Auditor" + Space(1) + "v1.0</B></td>")
            PrintLine(objfile, "<td align=right>" + Date.Now + "</td><br>")
            PrintLine(objfile, "</tr>")
            PrintLine(objfile, "<Tr ><Td Colspan='3'><Hr/></Td></Tr>")
            PrintLine(objfile, "<tr ><td  VAlign='Top'><b>Report Name:&nbsp</b>" + System.Net.WebUtility.HtmlEncode(ReportsTreeView.SelectedNode.Text) + "</td></tr>")

            ReferenceArchivename = System.IO.Path.GetFileName(Me.ReferenceArchiveTextBox.Tag)
            ReferenceArchivename = ReferenceArchivename + "(" + System.IO.Path.GetDirectoryName(Me.ReferenceArchiveTextBox.Tag) + ")"

            ' The "Compare all" test works because TranslateComparedArchive returns that text
            ' unchanged from Itemdictionary.
            If Not (TranslateComparedArchive = "Compare all") Then
                ComparedArchivename = System.IO.Path.GetFileName(TranslateComparedArchive)
                ComparedArchivename = ComparedArchivename + "(" + System.IO.Path.GetDirectoryName(TranslateComparedArchive) + ")"
            Else
                For Each comarch In CompareParmater.CompareArchive

                    CompArch = comarch
                    CompArchinves = System.IO.Path.GetFileName(CompArch)
                    CompArchinves = CompArchinves + "(" + System.IO.Path.GetDirectoryName(CompArch) + ")" + vbCr
                    CompArchiveList = CompArchiveList + CompArchinves
                    CompArchiveList = CompArchiveList + vbCrLf
                Next
                ComparedArchivename = CompArchiveList
            End If

            PrintLine(objfile, "<tr ><td  VAlign='Top'><b>Reference archive&nbsp</b>" + System.Net.WebUtility.HtmlEncode(ReferenceArchivename) + "</td></tr>")
            PrintLine(objfile, "<tr><td  VAlign='Top'><b>Compared archive(s)&nbsp</b>" + System.Net.WebUtility.HtmlEncode(ComparedArchivename) + "</td></tr>")
            PrintLine(objfile, "<Tr ><Td Colspan='3'><Hr/></Td></Tr>")

            PrintLine(objfile, "<TABLE border=1 style=background-color:buttonface width=100%>")
            PrintLine(objfile, "<tr>")
            For j = 0 To Me.ResultsGrid.Columns.Count - 1
                PrintLine(objfile, "<th align=left style=background-color:darkgray><b>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(Me.ResultsGrid.Columns(j).HeaderCell.Value)) & "</b></th>")
            Next
            PrintLine(objfile, "</tr>")

            If Me.ResultsGrid.Rows.Count < 1 Then
                PrintLine(objfile, "<tr height=1>")
                PrintLine(objfile, "<td>No changes were found</td>")
                PrintLine(objfile, "</tr>")
            ElseIf Me.ResultsGrid.Rows.Count > 0 Then
                For i = 0 To Me.ResultsGrid.Rows.Count - 1
                    PrintLine(objfile, "<tr height=1>")
                    For j = 0 To Me.ResultsGrid.Columns.Count - 1
                        ' Convert.ToString turns a Nothing cell into an empty string, so empty
                        ' cells are written as empty table cells.
                        PrintLine(objfile, "<td>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(Me.ResultsGrid.Rows(i).Cells(j).Value)) & "</td>")
                    Next
                    PrintLine(objfile, "</tr>")
                Next
            End If
            PrintLine(objfile, "</TABLE>")
            PrintLine(objfile, "</Table>")
            PrintLine(objfile, "</BODY>")
            PrintLine(objfile, "</HTML>")

            FileClose(objfile)
            exportedpath = HtmlFile
            ' Message boxes appear only in interactive mode; the silent export used for print
            ' preview reports nothing on success or failure.
            If isinteractiveexport Then
                MessageBox.Show("Report exported Successfully", "NTFS Security Auditor", MessageBoxButtons.OK)
            End If

        Catch ex As Exception
            FileClose(objfile)
            If isinteractiveexport Then
                MessageBox.Show("Report export failed: " + ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Function
#End Region

#Region "MakeTimeStampedSubfolder"
    ''' <summary>
    ''' Creates and returns &lt;inputpath&gt;\&lt;year&gt;-&lt;month&gt;-&lt;day&gt;
    ''' &lt;hour&gt;.&lt;minute&gt;.&lt;second&gt; from the local clock, with no zero padding; for
    ''' example, hour 9, minute 7 and second 3 give "9.7.3". CreateDirectory also makes any missing
    ''' parent folders and accepts a folder that already exists, so two calls in the same second
    ''' share a folder. The path is returned even when creation fails, because the exception is
    ''' swallowed.
    ''' </summary>
    Public Function MakeTimeStampedSubfolder(ByVal inputpath As String) As String
        Dim archivePath As String = String.Empty
        Dim timefolder As String = String.Empty

        Try
            timefolder = Now.Year() & "-" & Now.Month & "-" & Now.Day & Space(1) & Now.Hour() & "." & Now.Minute() & "." & Now.Second()
            archivePath = inputpath + "\" + timefolder
            System.IO.Directory.CreateDirectory(archivePath)
        Catch ex As Exception

        End Try
        Return archivePath
    End Function
#End Region

#Region "oBrowser_DocumentCompleted"
    ''' <summary>
    ''' Runs once the generated file has loaded, opens the print preview, then disposes the browser;
    ''' errors are ignored.
    ''' </summary>
    Private Sub oBrowser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        Dim oBrowser As Windows.Forms.WebBrowser = sender
        Try
            oBrowser.ShowPrintPreviewDialog()
            oBrowser.Dispose()
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "PrintPreview"
    ''' <summary>
    ''' Hands the table for the selected tab, with placeholder rows stripped by SetCompareResult,
    ''' together with the grid and the tab title, to frmComparePrintPreview.
    ''' </summary>
    Private Sub PrintPreview(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintButton.Click
        Dim ObjPreview As New frmComparePrintPreview
        ObjPreview.Resulttable = SetCompareResult()
        ObjPreview.ExportInHtml_Preview(Me.ResultsGrid, Me.CategoryTabControl.SelectedTab.Text, False)
    End Sub
#End Region

#Region "ExportAsWindow"
    ''' <summary>
    ''' A cancelled dialog returns Nothing, and Nothing = "" is true in Visual Basic, so nothing is
    ''' written. A literal is passed for the ByRef argument, so the path written by ExportInHtml is
    ''' not kept.
    ''' </summary>
    Private Sub ExportAsWindow(ByVal sender As System.Object, ByVal e As EventArgs) Handles ExportButton.Click
        Dim exportpath As String = String.Empty
        Try
            exportpath = ExportWindowPath(True)
            If Not exportpath = "" Then
                ExportInHtml(exportpath, True, "")
            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "HighlightDifference"
    ''' <summary>
    ''' Compares the second and third columns of each grid row and marks both cells red, bold and
    ''' underlined where they differ. DBNull values from the second column onward are first replaced
    ''' with an empty string so the &lt;&gt; test compares strings. Returns True only when the grid
    ''' has rows and no exception occurs.
    ''' </summary>
    Public Function HighlightDifference() As Boolean
        Dim j As Integer
        Dim Success As Boolean = False
        Dim i As Long
        Try

            If Me.ResultsGrid.Rows.Count > 0 Then
                For i = 0 To Me.ResultsGrid.Rows.Count - 1
                    For j = 1 To Me.ResultsGrid.ColumnCount - 1
                        If IsDBNull(Me.ResultsGrid.Rows(i).Cells(j).Value) Then Me.ResultsGrid.Rows(i).Cells(j).Value = ""
                    Next
                Next

                For i = 0 To Me.ResultsGrid.RowCount - 1
                    If (Me.ResultsGrid.Rows(i).Cells(1).Value <> Me.ResultsGrid.Rows(i).Cells(2).Value) Then
                        Me.ResultsGrid.Rows(i).Cells(1).Style.ForeColor = Color.Red
                        Me.ResultsGrid.Rows(i).Cells(2).Style.ForeColor = Color.Red
                        Me.ResultsGrid.Rows(i).Cells(1).Style.Font = New Font(Me.ResultsGrid.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                        Me.ResultsGrid.Rows(i).Cells(2).Style.Font = New Font(Me.ResultsGrid.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                    End If
                Next

                Me.ResultsGrid.Refresh()
                Success = True
            End If
        Catch ex As Exception
            Success = False
        End Try

        Return Success
    End Function

#End Region

#Region "HighlightModifiedValues"
    ''' <summary>
    ''' Treats the grid as old/new row pairs: rows 0 and 1, then 2 and 3, and so on, marking in both
    ''' rows every column whose values differ. The step-2 loop stops at Count-2, so with five rows
    ''' the pairs are (0,1) and (2,3) and row 4 is left unmarked. Returns True only when there were
    ''' rows and no exception occurred.
    ''' </summary>
    Public Function HighlightModifiedValues() As Boolean
        Dim j As Integer
        Dim Success As Boolean = False
        Dim i As Long
        Dim ShadedGrey As Boolean
        Dim LoopCount As Integer
        Try
            If Me.ResultsGrid.Rows.Count > 0 Then
                For i = 0 To Me.ResultsGrid.Rows.Count - 1
                    For j = 1 To Me.ResultsGrid.ColumnCount - 1
                        ' Setting Value writes an empty string into the bound cell in place of
                        ' DBNull, so the string comparison below does not meet DBNull.
                        If IsDBNull(Me.ResultsGrid.Rows(i).Cells(j).Value) Then Me.ResultsGrid.Rows(i).Cells(j).Value = ""
                    Next
                Next


                For i = 0 To Me.ResultsGrid.Rows.Count - 2 Step 2

                    For j = 0 To Me.ResultsGrid.ColumnCount - 1
                        If (Me.ResultsGrid.Rows(i).Cells(j).Value <> Me.ResultsGrid.Rows(i + 1).Cells(j).Value) Then
                            Me.ResultsGrid.Rows(i).Cells(j).Style.ForeColor = Color.Red
                            Me.ResultsGrid.Rows(i + 1).Cells(j).Style.ForeColor = Color.Red
                            Me.ResultsGrid.Rows(i).Cells(j).Style.Font = New Font(Me.ResultsGrid.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                            Me.ResultsGrid.Rows(i + 1).Cells(j).Style.Font = New Font(Me.ResultsGrid.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                        End If
                    Next
                Next
                LoopCount = 0
                ' ShadedGrey starts False, so even-numbered rows are shaded light grey and
                ' odd-numbered rows white, which gives the two rows of each pair different
                ' backgrounds.
                For i = 0 To Me.ResultsGrid.Rows.Count - 1

                    If ShadedGrey Then
                        Me.ResultsGrid.Rows(i).DefaultCellStyle.BackColor = Color.White
                        ShadedGrey = False
                    Else
                        Me.ResultsGrid.Rows(i).DefaultCellStyle.BackColor = Color.LightGray
                        ShadedGrey = True
                    End If

                Next
                Me.ResultsGrid.Refresh()
                Success = True
            End If
        Catch ex As Exception
            Success = False
        End Try

        Return Success
    End Function

#End Region

#Region "ExportDetails"
    ''' <summary>
    ''' Opens the processing dialog for the "Export" event, which Prepare turns into
    ''' ExportWithStatus; the cancel button is requested visible.
    ''' </summary>
    Public Function ExportDetails() As Boolean
        Try

            CreateProcessingDialog("Export", True)
        Catch ex As Exception

        End Try
    End Function
#End Region

#Region "ExportWithStatus"
    ''' <summary>
    ''' Exports every report in Absolutereports against every compared archive into a single new
    ''' timestamped folder under CompareParmater.Exportpath. Cancellation is checked before each
    ''' archive. Once it is set, the loops keep iterating but only update the description, so no
    ''' further files are written.
    ''' </summary>
    Public Sub ExportWithStatus()
        Dim rowcount As Integer = 0
        Dim comparedtable As DataTable
        Cancelled = False

        exportFolderPath = MakeTimeStampedSubfolder(CompareParmater.Exportpath)
        objProcessingDlg.SetMaxProgressBarValue(CompareParmater.Absolutereports.Count)

        For Each selectedreport In CompareParmater.Absolutereports
            objProcessingDlg.SetReportDescription("Exporting:" + Space(1) + selectedreport)
            ' A new combined table is made for each report and reused across that report's
            ' archives. CombineThreeDatas clears its rows each time but keeps its columns, so
            ' later archives of the same report add to the columns of earlier ones.
            comparedtable = New DataTable("Allresults")

            For Each comparedreport In CompareParmater.CompareArchive
                If Not Cancelled Then
                    ExportComparisonDetails(selectedreport, CompareParmater.ReferenceArchive, comparedreport, comparedtable, rowcount)
                Else
                    objProcessingDlg.SetReportDescription("Canceling export process...")

                End If
            Next
            ' The count rises only after all archives of a report, so with three reports every
            ' archive of the first reports 0 of 3 and every archive of the second reports 1 of 3.
            rowcount = rowcount + 1
        Next

    End Sub
#End Region
#Region "ExportComparisonDetails"

    ''' <summary>
    ''' Compares one report between the reference folder and one compared folder, then writes the
    ''' combined result to its own HTML file through CombineThreeDatas. Errors are logged, and the
    ''' batch goes on with the next archive.
    ''' </summary>
    Private Sub ExportComparisonDetails(ByVal Selectedreport As String, ByVal rReferenceArchive As String, ByVal rCompareArchive As String, ByRef Combinedtable As DataTable, Optional ByVal rowcount As Integer = 0)
        Dim primarykeys As New List(Of String)
        Dim catname As String = String.Empty
        Dim Exportdataset As New DataSet
        Try
            Exportdataset.Clear()
            Exportdataset.Tables.Clear()
            DatabaseHelper.GetRootCategoryForStandardReports(Selectedreport, catname)
            GetPrimayKeyList(catname, primarykeys)
            Dim comparearchivepath As String
            Dim referencearchivepath As String = rReferenceArchive + "\" + Selectedreport + ".csv"
            comparearchivepath = rCompareArchive + "\" + Selectedreport + ".csv"
            ComparisonEngine.CompareGivenInputs(Selectedreport, referencearchivepath, comparearchivepath, primarykeys, CurrentPath("", False), Exportdataset, "Shares")
            CombineThreeDatas(Selectedreport, rReferenceArchive, rCompareArchive, Exportdataset, Combinedtable)
            objProcessingDlg.SetProgress(rowcount, CompareParmater.Absolutereports.Count)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportComparisonDetails")
        End Try
    End Sub
#End Region

#Region "CombineThreeDatas"
    ''' <summary>
    ''' Flattens the three result tables into one table with section labels and writes it out. For
    ''' example, two added rows, no deleted rows and two modified rows give: ADDED RECORDS, a blank
    ''' row, the two rows, MODIFIED RECORDS, a blank row and the two rows, which is eight rows in
    ''' all.
    ''' </summary>
    Public Function CombineThreeDatas(ByVal SelectedReport As String, ByVal RefArchive As String, ByVal CompArchive As String, ByVal Resultdataset As DataSet, ByRef combinedresultable As DataTable) As Boolean
        combinedresultable.Clear()
        ' Columns are taken from the Added table. Merge adds any extra columns from the other two
        ' tables, because its default schema action is to add missing columns.
        ' The engine makes only the tables that got rows, Modified first: each is found by its name.
        For Each tableName As String In {"Added", "Deleted", "Modified"}
            If Not Resultdataset.Tables.Contains(tableName) Then Resultdataset.Tables.Add(tableName)
        Next
        ' Columns of the combined table are added by name only and kept as strings; columns that
        ' already exist from an earlier archive stay.
        LoadHeaders(Resultdataset.Tables("Added"), combinedresultable)
        ' The placeholder is removed before the row count is tested, so a table holding only "No
        ' data is available" adds no section.
        LoadEmptyRow(Resultdataset.Tables("Added"))
        If Resultdataset.Tables("Added").Rows.Count >= 1 Then
            ' Rows.Add with one value fills only the first column, so the label sits in the first
            ' column and the other cells stay empty.
            combinedresultable.Rows.Add("ADDED RECORDS")
            combinedresultable.Rows.Add("")
            combinedresultable.Merge(Resultdataset.Tables("Added"))
        End If
        LoadEmptyRow(Resultdataset.Tables("Deleted"))
        If Resultdataset.Tables("Deleted").Rows.Count >= 1 Then
            combinedresultable.Rows.Add("DELETED RECORDS")
            combinedresultable.Rows.Add("")
            combinedresultable.Merge(Resultdataset.Tables("Deleted"))
        End If
        LoadEmptyRow(Resultdataset.Tables("Modified"))
        If Resultdataset.Tables("Modified").Rows.Count >= 1 Then
            combinedresultable.Rows.Add("MODIFIED RECORDS")
            combinedresultable.Rows.Add("")
            combinedresultable.Merge(Resultdataset.Tables("Modified"))
        End If
        ' The combined table is never written empty: with no section at all, a single "No changes
        ' were found" row is added. Rows.Add needs at least one column, so a table with no columns
        ' throws here, and ExportComparisonDetails logs it.
        If combinedresultable.Rows.Count < 1 Then
            combinedresultable.Rows.Add("No changes were found")
        End If
        ' ExportPath returns exportFolderPath, but the writer ignores this argument and builds its
        ' path from exportFolderPath directly.
        ExportInHTML_Allrecords(SelectedReport, RefArchive, CompArchive, ExportPath, False, combinedresultable)
    End Function
#End Region
#Region "LoadHeaders"
    ''' <summary>
    ''' Adds to outputable every column of tableinput that it lacks, by name, so repeated calls
    ''' build the union of the column sets. An exception is logged and leaves the columns added
    ''' before it in place.
    ''' </summary>
    Public Sub LoadHeaders(ByVal tableinput As DataTable, ByRef outputable As DataTable)
        Dim col As DataColumn
        Try
            For Each col In tableinput.Columns
                If Not outputable.Columns.Contains(col.ColumnName) Then
                    outputable.Columns.Add(col.ColumnName)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadHeaders")
        End Try
    End Sub
#End Region

#Region "cboCompared_SelectedValueChanged"
    ''' <summary>
    ''' Each change of compared archive clears the grid and reloads through a new dialog under the
    ''' "LoadComboresults" event.
    ''' </summary>
    Private Sub cmbComparedArchives_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComparedArchivesComboBox.SelectedValueChanged
        Me.ResultsGrid.DataSource = Nothing
        CreateProcessingDialog("LoadComboresults")
    End Sub
#End Region

    ''' <summary>
    ''' Raised by the processing dialog when its cancel is used; ExportWithStatus reads the flag
    ''' before each archive.
    ''' </summary>
    Private Sub objProcessingDlg_onReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
        Cancelled = True
    End Sub


#Region "ExportInHTML_Allrecords"
    ''' <summary>
    ''' Always writes into exportFolderPath as &lt;report&gt;.Html, or as &lt;report&gt;_&lt;archive folder&gt;.Html
    ''' when there are several compared archives, and ignores Userexportpath. Opening in
    ''' Output mode replaces any existing file of that name.
    ''' </summary>
    Public Function ExportInHTML_Allrecords(ByVal SelectedReport As String, ByVal RefArchive As String, ByVal CompArchive As String, ByVal Userexportpath As String, ByVal isinteractiveexport As Boolean, ByVal resultable As DataTable) As Boolean
        Dim objfile As Integer
        Dim HtmlFile As String = String.Empty
        Dim ReferenceArchivename As String = String.Empty
        Dim ComparedArchivename As String = String.Empty

        Dim i As Integer
        Dim j As Integer
        Try
            objfile = FreeFile()


            ' For report R with archives ...\Run1 and ...\Run2 the files are R_Run1.Html and
            ' R_Run2.Html; with a single archive the file is R.Html.
            HtmlFile = exportFolderPath + "\" + SelectedReport
            If CompareParmater.CompareArchive.Count > 1 Then
                HtmlFile = HtmlFile + "_" + System.IO.Path.GetFileName(CompArchive)
            End If
            HtmlFile = HtmlFile & ".Html"

            FileOpen(objfile, HtmlFile, OpenMode.Output)

            PrintLine(objfile, "<HTML>")
            PrintLine(objfile, "<HEAD><TITLE>" + System.Net.WebUtility.HtmlEncode(SelectedReport) + "</TITLE></HEAD>")
            PrintLine(objfile, "<BODY>")
            PrintLine(objfile, "<TABLE width=100%>")
            PrintLine(objfile, "<tr>")

            PrintLine(objfile, "<td align=left><B>" & " Admin Report Kit for Windows Enterprise v7.3</B></td>")
            PrintLine(objfile, "<td align=right>" + Date.Now + "</td><br>")
            PrintLine(objfile, "</tr>")
            PrintLine(objfile, "<Tr ><Td Colspan='3'><Hr/></Td></Tr>")
            PrintLine(objfile, "<tr ><td  VAlign='Top'><b>Report Name:&nbsp</b>" + System.Net.WebUtility.HtmlEncode(SelectedReport) + "</td></tr>")

            ' Archive names here come from GetArchiveFormatDetails, not from the name(parent)
            ' format used by ExportInHtml and PreviewinHTML.
            ReferenceArchivename = DatabaseHelper.GetArchiveFormatDetails(RefArchive)
            ComparedArchivename = DatabaseHelper.GetArchiveFormatDetails(CompArchive)

            PrintLine(objfile, "<tr ><td  VAlign='Top'><b>Reference archive&nbsp</b>" + System.Net.WebUtility.HtmlEncode(ReferenceArchivename) + "</td></tr>")
            PrintLine(objfile, "<tr><td  VAlign='Top'><b>Compared archive(s)&nbsp</b>" + System.Net.WebUtility.HtmlEncode(ComparedArchivename) + "</td></tr>")
            PrintLine(objfile, "<Tr ><Td Colspan='3'><Hr/></Td></Tr>")

            PrintLine(objfile, "<TABLE border=1 Outset style=background-color:buttonface width=100%>")
            PrintLine(objfile, "<tr>")
            For j = 0 To resultable.Columns.Count - 1
                ' Header text is taken from the DataTable column names, because this writer works
                ' from the table and not from a grid.
                PrintLine(objfile, "<th align=left style=background-color:darkgray><b>" & System.Net.WebUtility.HtmlEncode(resultable.Columns(j).ColumnName) & "</b></th>")
            Next
            PrintLine(objfile, "</tr>")

            ' Tables coming from CombineThreeDatas always have at least one row, so this branch
            ' only applies to other callers that pass an empty table.
            If resultable.Rows.Count < 1 Then
                PrintLine(objfile, "<tr height=1>")
                PrintLine(objfile, "<td>No changes were found</td>")
                PrintLine(objfile, "</tr>")
            ElseIf resultable.Rows.Count > 0 Then
                For i = 0 To resultable.Rows.Count - 1
                    PrintLine(objfile, "<tr height=1>")
                    For j = 0 To resultable.Columns.Count - 1
                        PrintLine(objfile, "<td>" & System.Net.WebUtility.HtmlEncode(resultable.Rows(i)(j).ToString) & "</td>")
                    Next
                    PrintLine(objfile, "</tr>")
                Next
            End If
            PrintLine(objfile, "</TABLE>")
            PrintLine(objfile, "</Table>")
            PrintLine(objfile, "</BODY>")
            PrintLine(objfile, "</HTML>")

            FileClose(objfile)
            If isinteractiveexport Then
                MessageBox.Show("Report exported Successfully", "NTFS Security Auditor", MessageBoxButtons.OK)
            End If

        Catch ex As Exception
            ' On failure the file number is released but no message is shown, even in interactive
            ' mode.
            FileClose(objfile)
        End Try
    End Function
#End Region
#Region "dgComparedresult_CellPainting"
    Private Sub dgComparedresult_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ResultsGrid.CellPainting
    End Sub
#End Region

#Region "MergeSpecifiedTables"
    ''' <summary>
    ''' Merges the tables at positions 0, 2 and 3 of Originalds into the tables at the same
    ''' positions in DesiredDs. The first failing merge stops the rest, and the exception is logged.
    ''' </summary>
    Private Sub MergeSpecifiedTables(ByVal Originalds As DataSet, ByRef DesiredDs As DataSet)
        Try
            DesiredDs.Tables(0).Merge(Originalds.Tables(0))
            DesiredDs.Tables(2).Merge(Originalds.Tables(2))
            DesiredDs.Tables(3).Merge(Originalds.Tables(3))
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MergeSpecifiedTables")
        End Try
    End Sub
#End Region
End Class
End Namespace
