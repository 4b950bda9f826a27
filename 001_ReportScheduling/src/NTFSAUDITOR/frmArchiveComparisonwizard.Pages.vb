Imports NTFSAuditorCommon
Imports System.IO


Namespace NTFSAUDITOR
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents ShowCompReportsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents WizardButtonsGroup As System.Windows.Forms.GroupBox
    Public WithEvents ToolStripShowCompReports As System.Windows.Forms.ToolStrip
    Friend WithEvents SecondArchiveGroup As System.Windows.Forms.GroupBox


#Region "Variable"





#End Region


#Region "Property Procedures"

    Public Property ShowInvalidreportgroup() As Boolean
        Get
            ' Backed by _exportRequested. The property and its field share one value.
            Return _exportRequested
        End Get
        Set(ByVal value As Boolean)
            _exportRequested = value
        End Set
    End Property

    Public Property IsUserInput() As Boolean
        Get
            ' Backed by _isComparing. The property and its field share one value.
            Return _isComparing
        End Get
        Set(ByVal value As Boolean)
            _isComparing = value
        End Set
    End Property

    Public Property ItemToLoad() As String
        Get
            Return _itemToLoadValue
        End Get
        Set(ByVal value As String)
            _itemToLoadValue = value
        End Set
    End Property

    Public Property TempReferenceArchive() As String
        Get
            ' Written by GetReferenceArchiveReports and read by IsReferenceSelected.
            Return _referenceArchivePath
        End Get
        Set(ByVal value As String)
            _referenceArchivePath = value
        End Set
    End Property


#End Region

#Region "Description"

    ''' <summary>
    ''' Subroutine to provide the description for the indicated steps
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetStepDescription(ByVal strstep As String) As String
        ' Maps "STEP1" to "STEP5" to the title text. Any other key returns an empty string, so
        ' steps 6 and 7 of "By reports" show a blank title.
        Dim objStepThreeTitleDescription As String = String.Empty
        Dim StrStepTitle As String

        Try
            StrStepTitle = String.Empty

            If strstep = "STEP1" Then
                objStepThreeTitleDescription = "Select a category for comparison either by archive date or based on archive reports"
            ElseIf strstep = "STEP2" Then
                objStepThreeTitleDescription = "Select a reference archive"
            ElseIf strstep = "STEP3" Then
                objStepThreeTitleDescription = "Select compared archive(s) for compariosn"
            ElseIf strstep = "STEP4" Then
                objStepThreeTitleDescription = "Select the details for exporting or viewing the results"
            ElseIf strstep = "STEP5" Then
                objStepThreeTitleDescription = "Reports the summary about the selected archives for comparison"
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetStepDescription")
        End Try
        Return objStepThreeTitleDescription
    End Function

#End Region

#Region "UI"

    ''' <summary>
    ''' Subroutine to initialize the control on the form when load
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeWizard()

        Try

            'initializing the screen for first selection
            ReportScheduling.DatabaseHelper.SelectedCategory = "By Date"
            WizardPagePanel.BringToFront()
            pnlRefSelByArchives.SendToBack()
            cmdBack.Enabled = False
            Me.cmdNext.Enabled = True
            cmdFinish.Enabled = False

            SetStepDetails(_currentStep, True)

            'Disabling the target selection
            SetExportOptionsEnabled(False)


            'Setting export path
            txtExportpath.Text = mGlob.CurrentPath("Export", True)


            ' Setting SelectedIndex on an empty combo box would throw, so the first archive is
            ' preselected only when one exists.
            If CboRepSelByreports.Items.Count > 0 Then
                CboRepSelByreports.SelectedIndex = 0
            End If


            'Setting Report toolstrip
            toolstripShowReport.Visible = False
            ToolStripShowCompReports.Visible = False

            'initializing the trees
            InitializeArchiveNamesTree(trvRefNameSelByArchives)
            InitializeArchiveNamesTree(trvArchiveNameCompSelByArchives)

            InitializeReportsTree(trvRepSelByreports)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IntializeWizard")
        End Try


    End Sub

    ''' <summary>
    ''' Shows the step number and the description of the step
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetStepDetails(ByVal strstepno As Integer, ByVal Reset As Boolean)

        Try
            ' "By Date" shows the total from _reportStep, and any other category uses _resultStep.
            ' For example, step 3 with a total of 5 reads "Step 3 of 5".
            If ReportScheduling.DatabaseHelper.SelectedCategory = "By Date" Then
                lblStep.Text = "Step" & Space(1) & strstepno & Space(1) & "of" & Space(1) & _reportStep
            Else
                lblStep.Text = "Step" & Space(1) & strstepno & Space(1) & "of" & Space(1) & _resultStep
            End If
            'Step Title
            lblStepDescription.Text = GetStepDescription("STEP" & strstepno)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetStepDetails")
        End Try

    End Sub

    ''' <summary>
    ''' To toggle the panels according to the step number
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TogglePanelForSteps(ByVal comparision As String)

        Try

            ' Both branches move one panel forward per call. Each step checks the current
            ' selection before raising _currentStep and falls back through the Decrease methods
            ' when a check fails.
            If comparision = "By Date" Then


                ' Step 1 has no check, so moving from the category choice to reference selection
                ' always succeeds.
                If _currentStep = 1 Then

                    GetReferenceselectionForwardByarchives()


                    ''Setting the param for showing summary panel
                    IncreaseStepByDate()

                    SetStepDetails(_currentStep, True)

                ElseIf _currentStep = 2 Then

                    'validating the reference part
                    If Me.ValidateReferenceStepForArchives = True Then

                        ' This also stores the reference path in TempReferenceArchive, which the
                        ' step 3 check compares against. So step 2 must pass before step 3 can
                        ' tell the reference apart.
                        If Me.GetReferenceArchiveReports(_referenceArchives) = True Then

                            GetComparedSelectionForwardByarchives()

                            IncreaseStepByDate()

                        Else

                            MessageBox.Show("The selected archive has no reports for comparison.", "Archive Comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            DecreaseStepByDate()
                        End If

                    Else
                        DecreaseStepByDate()
                    End If


                    SetStepDetails(_currentStep, True)


                ElseIf _currentStep = 3 Then

                    'Validating the selected archives
                    If Me.IsReferenceSelected(lstvArchiveNameCompSelByArchives) = False Then

                        If Me.ValidateComparedArchives() = True Then

                            ' SeperateValidReports only adds names that are not already present,
                            ' so both lists must be emptied here. Otherwise a previous pass would
                            ' keep its entries.
                            AbsoluteReportList.Clear()
                            _compareArchiveNames.Clear()

                            Dim ListOfValidatedarchives As New List(Of String)
                            Dim ListofInvalidarchives As New List(Of String)


                            ' _comparedArchives is rebuilt from the current checks in
                            ' lstvArchiveNameCompSelByArchives, so unchecking an archive takes effect on the next
                            ' Next press.
                            Me.GetComparedArchives(_comparedArchives)

                            If Me.IsAllArchivesAreValid(_comparedArchives, ListOfValidatedarchives, ListofInvalidarchives) = True Then


                                Dim objvalidation As New ValidationDialog

                                ''''Seperation of the selected archives into valid and invalid archives
                                Me.SeperateValidReports()

                                ' No reference report is left that the compared archives share, so
                                ' the step is sent back instead of moving on to export settings.
                                If AbsoluteReportList.Count = 0 Then

                                    MessageBox.Show("The selected compared archives doesnot have any of the reports in common for comparison." & Chr(13) & Chr(10) & "Please select a valid compared archive(s) for comparison.", "Archive Comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    DecreaseStepByDate()

                                Else

                                    ''Showing the invalid archives
                                    If _compareArchiveNames.Count <> 0 Then

                                        For Each strselectedarchive As String In _compareArchiveNames

                                            objvalidation.ReportListView.Items.Add(strselectedarchive)

                                        Next

                                        objvalidation.ShowDialog()

                                        If objvalidation.DialogResult = Windows.Forms.DialogResult.OK Then
                                            Me.GetExporSettingsForwardByarchives()
                                            Me.IncreaseStepByDate()


                                        Else
                                            Me.DecreaseStepByDate()
                                        End If
                                    Else


                                        Me.GetExporSettingsForwardByarchives()
                                        Me.IncreaseStepByDate()

                                    End If


                                End If

                                objvalidation.Dispose()

                            Else
                                ' Only checked rows whose ImageKey matches a missing folder turn
                                ' yellow. The colour is cleared by IsReferenceSelected on the next
                                ' attempt.
                                MarkInvalidPath(ListofInvalidarchives, lstvArchiveNameCompSelByArchives)

                                MessageBox.Show("The archive(s) marked as yellow are not valid path.Please uncheck the items to proceed comparison.", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                DecreaseStepByDate()

                            End If

                        Else
                            DecreaseStepByDate()

                        End If

                    Else
                        DecreaseStepByDate()
                    End If

                    SetStepDetails(_currentStep, True)

                ElseIf _currentStep = 4 Then
                    '' to track the refence archive

                    ReferenceArchivePath = String.Empty


                    'get reference selection
                    CompareArchiveList.Clear()
                    ' Only the first checked item is used as the reference. This needs at least
                    ' one checked item, which step 2 required. With none, Item(0) throws and the
                    ' catch only logs.
                    ReferenceArchivePath = lstRefArchiveNameSelectionByArchives.CheckedItems.Item(0).ImageKey


                    'get compared selection
                    Me.GetComparedArchives(CompareArchiveList)

                    'writing to summary
                    WriteSummaryPanel()
                    GetSummaryPanelForwardByarchives()

                    IncreaseStepByDate()

                    SetStepDetails(_currentStep, True)

                End If

            ElseIf comparision = "By reports" Then

                If _currentStep = 1 Then
                    'byreports
                    GetReportselectionForwardByreports()

                    ' Cancel stays enabled only while at least one node in trvRepSelByreports is
                    ' checked.
                    Me.cmdNext.Enabled = Me.HasCheckedNodes(trvRepSelByreports)

                    ''Increase STEP
                    IncreaseStepByReports()

                    SetStepDetails(_currentStep, True)


                ElseIf _currentStep = 2 Then
                    '' If the control is @ 2nd step then it proceeds with the reference path selection

                    'to get the tick entries of report
                    Me.LoadSelectedreportsinTreeview(trvRepSelByreports, ReportNames)

                    'Getting the reference server and its time periods
                    GetServerSelection_Forward_Byreports()

                    ''Increase STEP
                    IncreaseStepByReports()

                    SetStepDetails(_currentStep, True)


                ElseIf _currentStep = 3 Then

                    '' Checking whether a server is selected in all reports or not

                    If Me.IsServerSelected_ForAllReports = True Then
                        'increase the steps
                        IncreaseStepByReports()

                        'setting the reference servers and its time periods
                        Me.GetReferenceServer_TimePeriods_byreports()

                        'Lay Relop in respective reports
                        Me.LoadReports_For_RefTimePeriodSelection()


                    Else
                        MessageBox.Show("Please select server(s) for each report", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Me.DecreaseStepByreports()
                    End If

                    SetStepDetails(_currentStep, True)


                ElseIf _currentStep = 4 Then


                    ' Every reference server must have a time period before the compared time
                    ' periods are loaded.
                    If Me.IsTimeSelectedForAllReference = True Then

                        'increase the steps
                        IncreaseStepByReports()

                        'getting the selected compared reference time periods
                        Me.GetComparedServer_TimePeriods_byreports()

                        'Lay Relop in respective reports
                        Me.LoadReportsForComparedTimePeriodSelection()

                    Else
                        MessageBox.Show("Please select time period for each reference server", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Me.DecreaseStepByreports()
                    End If

                    SetStepDetails(_currentStep, True)

                ElseIf _currentStep = 5 Then

                    ' Every compared server must have a time period before the export settings are
                    ' shown.
                    If Me.IsTimeSelectedForAllCompared = True Then

                        'increase the steps
                        IncreaseStepByReports()

                        'Get Export settings
                        Me.GetExporSettings_Forward_Byreports()


                    Else
                        MessageBox.Show("Please select time period for each compared server(s)", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Me.DecreaseStepByreports()
                    End If

                    SetStepDetails(_currentStep, True)


                ElseIf _currentStep = 6 Then

                    'increase the steps
                    IncreaseStepByReports()

                    ' The chosen time periods' archives, as step 4 of "By Date" takes its own
                    ReferenceArchiveForReports = ArchivesOfTimePeriods(trvRefServerTimeSelByreports, "").FirstOrDefault()
                    CompareArchiveForReports = ArchivesOfTimePeriods(trvCompTimeSelection, "")

                    'writing to summary
                    WriteSummaryPanel_Byreprots()
                    Me.GetSummaryPanel_Forward_Byreports()

                    SetStepDetails(_currentStep, True)

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TogglePanelForSteps")
        End Try


    End Sub

    ''' <summary>
    ''' Increase the step count after validating the current step
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub IncreaseStepByDate()
        'Increasing the step numbers
        _currentStep = _currentStep + 1
    End Sub


    ''' <summary>
    ''' Increase the step count after proper user input validation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub IncreaseStepByReports()
        _currentStep = _currentStep + 1
    End Sub

    ''' <summary>
    ''' Decrease the step count after proper user input validation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DecreaseStepByDate()
        '' Decrease the step by 1
        _currentStep = _currentStep - 1
        ' Stepping back one and re-running TogglePanelForSteps repeats the forward work of the
        ' previous step, and that work raises the count again. A rejected step therefore ends on
        ' the same number with its panel rebuilt. For example, a failed check at step 2 gives 2 -
        ' 1 = 1, then the step 1 branch gives 1 + 1 = 2. A failure at step 3 re-runs step 2, so
        ' the reference archive is validated again, and a failure there continues one step further
        ' back.
        TogglePanelForSteps("By Date")
    End Sub

    ''' <summary>
    ''' Decrease the step count after proper user input validation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DecreaseStepByreports()
        '' Decrease the step by 1
        _currentStep = _currentStep - 1
        ' Same round trip as DecreaseStepByDate but through the "By reports" branches. A failure
        ' at step 4 drops to 3, which re-checks the servers and re-loads the reference time
        ' periods before returning to 4.
        TogglePanelForSteps("By reports")
    End Sub


    ''' <summary>
    ''' Seperating the valid reports and its selected compared archives
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SeperateValidReports()

        Dim strReportitem As String
        Dim Onelistviewitem As ListViewItem
        Dim blnDescisionMaker As Boolean
        Try


            ' Each reference report ends up in exactly one of two lists: AbsoluteReportList for
            ' reports kept for comparison, and _compareArchiveNames for reports shown as excluded.
            ' Both lists skip duplicates.
            For Each strReportitem In _referenceArchives

                blnDescisionMaker = False
                Onelistviewitem = New ListViewItem()


                For Each strarchivetm As String In _comparedArchives

                    If HasComparedArchive(strarchivetm, strReportitem) = True Then
                        blnDescisionMaker = True
                    Else
                        blnDescisionMaker = False
                        Exit For
                    End If

                Next

                If blnDescisionMaker Then

                    If Not AbsoluteReportList.Contains(strReportitem) Then
                        AbsoluteReportList.Add(strReportitem)
                    End If

                Else
                    If Not _compareArchiveNames.Contains(strReportitem) Then
                        _compareArchiveNames.Add(strReportitem)
                    End If
                End If

            Next


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateValidReports")
        End Try

    End Sub

    ''' <summary>
    ''' Deciding whether all the selected archives are pure archive 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsAllArchivesAreValid(ByVal Selectedlist As List(Of String), ByRef PureArchiveList As List(Of String), ByRef ImpureArchiveList As List(Of String)) As Boolean

        Dim blnIsValidPath As Boolean = False
        Dim Archiveitem As String

        Try

            'Clearing the array list for new selections
            PureArchiveList.Clear()
            ImpureArchiveList.Clear()

            ' Collecting pure and impure archives from the selected list
            For Each Archiveitem In Selectedlist
                ' An archive is valid only if its folder exists at this moment. Each path lands
                ' once in exactly one of the two lists.
                If IO.Directory.Exists(Archiveitem) Then
                    If Not PureArchiveList.Contains(Archiveitem) Then
                        PureArchiveList.Add(Archiveitem)
                    End If
                Else
                    If Not ImpureArchiveList.Contains(Archiveitem) Then
                        ImpureArchiveList.Add(Archiveitem)
                    End If
                End If
            Next


            ''Finding whether all the selected archives are valid paths
            If ImpureArchiveList.Count = 0 Then
                blnIsValidPath = True
            Else
                blnIsValidPath = False
            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAllArchivesAreValid")
        End Try
        Return blnIsValidPath
    End Function


    ''' <summary>
    ''' Subroutine to toggle steps in backward direction
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TogglePanelForStepsBackWard(ByVal strComparisontype As String)

        Try
            ' Moving back shows the panel of the earlier step and lowers the count. From step 3
            ' onward Finish stays enabled, while Next stays disabled in every branch.
            If strComparisontype = "By Date" Then


                If _currentStep = 1 Then

                    'list back the search panel and its heading
                    WizardPagePanel.BringToFront()

                    cmdBack.Enabled = False
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                    ''Setting the backward param
                    _currentStep = _currentStep + 1

                    SetStepDetails(_currentStep, False)

                ElseIf _currentStep = 2 Then

                    WizardPagePanel.BringToFront()

                    cmdBack.Enabled = False
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False


                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)

                ElseIf _currentStep = 3 Then

                    pnlRefSelByArchives.BringToFront()

                    cmdBack.Enabled = True
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)

                ElseIf _currentStep = 4 Then

                    TargetPanel.BringToFront()

                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)

                    cmdBack.Enabled = True
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                ElseIf _currentStep = 5 Then
                    Me.pnlExportSettings.BringToFront()


                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)

                    cmdBack.Enabled = True
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                End If

            ElseIf strComparisontype = "By reports" Then
                'Report Based Selection
                'byreports
                If _currentStep = 1 Then

                    'list back the search panel and its heading
                    WizardPagePanel.BringToFront()
                    cmdBack.Enabled = False
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                    ''Setting the backward param
                    _currentStep = _currentStep + 1

                    SetStepDetails(_currentStep, False)

                ElseIf _currentStep = 2 Then

                    WizardPagePanel.BringToFront()
                    cmdBack.Enabled = False
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)


                ElseIf _currentStep = 3 Then

                    PnlRepSelByReports.BringToFront()
                    cmdBack.Enabled = True
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)

                ElseIf _currentStep = 4 Then

                    PnlServerSelByreports.BringToFront()

                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)

                    cmdBack.Enabled = True
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                ElseIf _currentStep = 5 Then

                    pnlRefServerTimeSelByreports.BringToFront()

                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)

                    cmdBack.Enabled = True
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False


                ElseIf _currentStep = 6 Then

                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)


                    ' Leaving the later steps sends the summary page (SummaryPanel) behind, so it cannot cover
                    ' the panel being shown.
                    Me.pnlCompTimeSelection.BringToFront()
                    SummaryPanel.SendToBack()
                    cmdBack.Enabled = True
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                ElseIf _currentStep = 7 Then

                    ''Setting the backward param
                    _currentStep = _currentStep - 1

                    SetStepDetails(_currentStep, False)


                    pnlExportSettings.BringToFront()
                    SummaryPanel.SendToBack()
                    cmdBack.Enabled = True
                    Me.cmdNext.Enabled = True
                    cmdFinish.Enabled = False

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TogglePanelForStepsBackWard")
        End Try

    End Sub

    ''' <summary>
    ''' Function to collect the reports of the reference archive
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetReferenceArchiveReports(ByRef RefreportsList As List(Of String)) As Boolean
        Dim blnIsGetRefreportsSuccess As Boolean = False
        Dim strReferenceArcPath As String = String.Empty
        Dim aryreferencereports As String() '' To store the report names of selected archives
        Dim strreferencerep As String

        Try
            ' The list is passed in and emptied first, so callers always receive only this
            ' archive's reports.
            RefreportsList.Clear() '' Clearing the previous availble values

            '' Grabbing the first element always
            strReferenceArcPath = lstRefArchiveNameSelectionByArchives.CheckedItems.Item(0).ImageKey
            ' TempReferenceArchive is kept so that step 3 can refuse the reference archive as a
            ' compared archive.
            TempReferenceArchive = lstRefArchiveNameSelectionByArchives.CheckedItems.Item(0).ImageKey


            ' A missing folder leaves the list empty, so the result is False, the same as a folder
            ' with no reports.
            If System.IO.Directory.Exists(strReferenceArcPath) Then

                'Collecting the report names of the selected archive
                aryreferencereports = Directory.GetFiles(strReferenceArcPath, "*.csv")

                For Each oneval As String In aryreferencereports

                    strreferencerep = String.Empty
                    ' A report name is the .csv file name without its extension. For example,
                    ' "Shares.csv" gives "Shares", and each name is kept once.
                    strreferencerep = System.IO.Path.GetFileNameWithoutExtension(oneval)

                    If Not RefreportsList.Contains(strreferencerep) Then
                        RefreportsList.Add(strreferencerep)
                    End If

                Next
            End If

            'to check whether the reference archive has reports or not
            If RefreportsList.Count > 0 Then
                blnIsGetRefreportsSuccess = True
            Else
                blnIsGetRefreportsSuccess = False
            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetReferencearchivereports")
        End Try
        Return blnIsGetRefreportsSuccess
    End Function

    ''' <summary>
    ''' subroutine to mark the invalid path in the comparison
    ''' </summary>
    ''' <param name="lstitem"></param>
    ''' <param name="Displayedarea"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MarkInvalidPath(ByVal lstitem As List(Of String), ByVal Displayedarea As ListView) As Boolean

        Dim CheckedList As ListView.CheckedListViewItemCollection

        Try
            ' Only checked rows are compared, so an unchecked invalid path is never coloured.
            CheckedList = Displayedarea.CheckedItems
            For Each strArchiveForComparison As String In lstitem
                For Each lsvmarkitem As ListViewItem In CheckedList
                    If lsvmarkitem.ImageKey = strArchiveForComparison Then
                        lsvmarkitem.BackColor = Color.Yellow
                    End If
                Next
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MarkInvalidPath")
        End Try

    End Function

    ''' <summary>
    ''' Subroutine to validate that the reference path is not part of the archive selection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsReferenceSelected(ByVal ReferenceList As ListView) As Boolean

        Dim blnErrorValue As Boolean = False
        Dim DisplayItems As ListView.CheckedListViewItemCollection

        Dim Displayeditem As ListView.ListViewItemCollection

        Try


            DisplayItems = ReferenceList.CheckedItems
            Displayeditem = ReferenceList.Items

            For Each allitms As ListViewItem In Displayeditem

                ' All rows are reset to white first. This clears the yellow from MarkInvalidPath
                ' and the red from an earlier failed check before the new result is shown.
                allitms.BackColor = Color.White

            Next

            ' Only the first checked row that matches the reference is marked red, and the message
            ' is shown once because the loop exits there.
            For Each selectedArchive As ListViewItem In DisplayItems

                If selectedArchive.ImageKey = TempReferenceArchive Then

                    selectedArchive.BackColor = Color.Red

                    MessageBox.Show("Please select archive(s) other than reference archive for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    blnErrorValue = True
                    Exit For

                End If

            Next


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsReferenceSelected")
        End Try

        Return blnErrorValue
    End Function

    ''' <summary>
    ''' Subroutine to collect the selected compared archives
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetComparedArchives(ByRef Arcolllst As List(Of String)) As Boolean

        Dim blnGetComparedsel As Boolean = False
        Dim DisplayItems As ListView.CheckedListViewItemCollection

        Dim Onlistviewitem As ListViewItem

        Try

            ' The caller's list is emptied, so a previous selection never mixes with the current
            ' one.
            Arcolllst.Clear()
            DisplayItems = lstvArchiveNameCompSelByArchives.CheckedItems

            ' ImageKey carries the archive folder path. Duplicates are dropped, and the list keeps
            ' the order of the checked items.
            For Each Onlistviewitem In DisplayItems
                If Not Arcolllst.Contains(Onlistviewitem.ImageKey) Then
                    Arcolllst.Add(Onlistviewitem.ImageKey)
                End If
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetComparedArchives")
        End Try

    End Function

    ''' <summary>
    ''' Subroutine to validate the reference step selection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateReferenceStepForArchives() As Boolean
        Dim blnIsReferenceOk As Boolean = False


        Try


            ' At least one checked reference archive is required, because later steps read
            ' lstRefArchiveNameSelectionByArchives.CheckedItems.Item(0).
            If lstRefArchiveNameSelectionByArchives.CheckedItems.Count <= 0 Then
                blnIsReferenceOk = False
                MessageBox.Show("Please select a reference archive for comparison", "Archive Comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else

                blnIsReferenceOk = True
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateReferenceStep_Forarchives")
        End Try
        Return blnIsReferenceOk
    End Function

    ''' <summary>
    ''' Subroutine to validate that the reference archive is not part of the compared archive(s) selection based on reports
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsReferenceSelectedByReports(ByVal ComparedList As ListView) As Boolean
        Dim DisplayItems As ListView.CheckedListViewItemCollection
        Dim Displayeditem As ListView.ListViewItemCollection
        Dim blnErrorValue As Boolean = False
        Try


            DisplayItems = ComparedList.CheckedItems
            Displayeditem = ComparedList.Items

            ' Resets earlier red marks before checking against ReferenceArchiveKey, the reference
            ' used by the comparison based on reports.
            For Each allitms As ListViewItem In Displayeditem

                allitms.BackColor = Color.White

            Next

            For Each selectedArchive As ListViewItem In DisplayItems

                ' ReferenceArchiveKey must already hold the reference archive's path, because rows
                ' are matched on ImageKey.
                If selectedArchive.ImageKey = ReferenceArchiveKey Then

                    selectedArchive.BackColor = Color.Red

                    MessageBox.Show("Please select archive(s) other than reference archive for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    blnErrorValue = True
                    Exit For

                End If

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsReferenceSelected_byreports")
        End Try

        Return blnErrorValue
    End Function

#End Region


End Class

End Namespace
