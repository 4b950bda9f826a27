' Shows the archive export history kept in the tblArchiveHistory table of Archive.src in a grid,
' and lets the user open an export's CSV reports, delete one export, or wipe the whole history.
' Load, refresh, remove and clear-all all go through ShowProcessingDialog. It stores an event id
' in EventId and opens a modal marquee dialog that holds this form as its data collector. Prepare
' then branches on that id to LoadArchiveHistory, DoCleanUp or Clearall, and closes the dialog.
' The grid binds the query result, hides ExportPath, and adds a link column named BTR whose clicks
' pass the row's path and labels to LoadReports.
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Public Class frmHistoryWindow
    'To track the module
    Public Const MODULE_NAME As String = "frmHistoryWindow"
    'User define
    Private WithEvents objProcessingDlg As New NTFSAuditorDomainScanner.ProcessingDialog

    ''' <summary>
    ''' Written by ShowProcessingDialog and read by Prepare; an id that Prepare does not list
    ''' selects no work, only the title changes and the close.
    ''' </summary>
    Private mstrEventId As String = String.Empty
    Public Property EventId() As String
        Get
            Return mstrEventId
        End Get
        Set(ByVal value As String)
            mstrEventId = value
        End Set
    End Property

    ''' <summary>
    ''' A fresh ProcessingDialog replaces the field on every call, and ShowDialog blocks until it
    ''' closes, so the caller resumes only after the run ends; the cancel button and progress bar
    ''' are switched off, so the user cannot cancel a run.
    ''' </summary>
    Private Sub ShowProcessingDialog(ByVal EvId As String)
        EventId = EvId
        Dim frmProgress As New NTFSAuditorDomainScanner.frmProgressDialog
        frmProgress.pbrProgress.Style = ProgressBarStyle.Marquee
        frmProgress.cmdCancel.Visible = False
        objProcessingDlg = New NTFSAuditorDomainScanner.ProcessingDialog
        objProcessingDlg.ProgressDialog = frmProgress
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Reads the id that ShowProcessingDialog stored and updates titles on the dialog that call
    ''' created, so it must run after that call has set EventId.
    ''' </summary>
    Public Sub Prepare()
        Try
            objProcessingDlg.SetTitle("Loading History...")

            ' Start comes from the form load and refresh, ClearItemHistory from the Delete cell
            ' and the Remove button, and ClearEntireHistory from the confirmed clear-all button.
            Select Case mstrEventId
                Case "Start"
                    LoadArchiveHistory()
                Case "ClearItemHistory"
                    DoCleanUp()
                Case "ClearEntireHistory"
                    Clearall()
            End Select

            objProcessingDlg.SetTitle("Closing...")
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
        End Try
    End Sub
    Public Sub Clearall()
        Try
            ' ClearArchiveHistory catches its own errors, so the grid below is emptied even if the
            ' table call fails.
            ClearArchiveHistory()
            Dim item As New Object
            For Each row As DataGridViewRow In HistoryGrid.Rows.Cast(Of DataGridViewRow)().ToList() ' a copy: Mono refuses removing from the collection it enumerates
                HistoryGrid.Rows.Remove(row)
            Next
            ' Dropping the columns also removes the BTR link column, leaving an empty grid until
            ' the next load rebuilds it.
            HistoryGrid.Columns.Clear()
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Clearall")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a button column named BT, the name the cell-click handler compares against to run a
    ''' single-row delete.
    ''' </summary>
    Private Sub AddButtonColumn()
        Dim btnColumn As New DataGridViewButtonColumn()
        Try
            With btnColumn
                .HeaderText = "Delete"
                .Text = "Delete"
                .Tag = "BT"
                .Name = "BT"
                .UseColumnTextForButtonValue = True
                ' With the three bound columns at positions 0 to 2, display index 3 places this
                ' column right after them.
                .DisplayIndex = 3
            End With
            HistoryGrid.Columns.Add(btnColumn)
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddButtonColumn")
        End Try
    End Sub

    Private Sub AddLinkColumn()
        Dim LinkColumn As DataGridViewLinkColumn
        Try
            LinkColumn = New DataGridViewLinkColumn()
            HistoryGrid.Columns.Add(LinkColumn) ' first: Mono's link column refuses its colours and text outside a grid
            With LinkColumn
                .HeaderText = "List of reports"
                ' Because UseColumnTextForLinkValue is set below, every cell shows the fixed link
                ' text rather than a reportlist value.
                .DataPropertyName = "reportlist"
                .LinkBehavior = LinkBehavior.SystemDefault
                .LinkColor = Color.Blue
                .TrackVisitedState = True
                .VisitedLinkColor = Color.Red
                .Text = "Click here to view reports"
                .DisplayIndex = 3
                .UseColumnTextForLinkValue = True
                ' The name BTR is how dgHistory_CellClick recognises a click on this link.
                .Tag = "BTR"
                .Name = "BTR"
            End With
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddLinkColumn")
        End Try
    End Sub

    Private Sub frmHistoryWindow_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' F5 reuses the refresh button's handler, so both go through the same clear-and-reload
            ' path.
            If e.KeyCode = Keys.F5 Then
                RefreshToolStripButton_Click(sender, New EventArgs)
            End If
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmHistoryWindow_KeyDown")
        End Try
    End Sub

    Private Sub HistoryWinow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The initial load runs inside the modal processing dialog, so the form itself appears
            ' only after that dialog closes.
            Call ShowProcessingDialog("Start")
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "HistoryWinow_Load")
        End Try
    End Sub

    Private Sub dgHistory_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles HistoryGrid.CellContentClick
        Try
            ' A negative column index means the row header was clicked, which has no content to
            ' act on.
            If e.ColumnIndex >= 0 Then
                If e.ColumnIndex = HistoryGrid.Columns.Item("BTR").Index Then
                    ' Cell values are passed as Object into the String parameters of LoadReports:
                    ' ExportPath as the folder, and the name and date as labels. The hidden
                    ' ExportPath column can still be read by name.
                    LoadReports(HistoryGrid.Rows(e.RowIndex).Cells("ExportPath").Value, HistoryGrid.Rows(e.RowIndex).Cells("Archive Name").Value, HistoryGrid.Rows(e.RowIndex).Cells("Exported Date").Value)
                ElseIf e.ColumnIndex = HistoryGrid.Columns.Item("BT").Index Then
                    Dim fparent As String = String.Empty
                    If HistoryGrid.RowCount > 0 Then
                        fparent = HistoryGrid.Rows(e.RowIndex).Cells("ExportPath").Value
                        ' DoCleanUp removes the clicked row (the click selected it), its folder and its records.
                        Call ShowProcessingDialog("ClearItemHistory")
                    End If
                End If
            End If
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "dgHistory_CellClick")
        End Try
    End Sub

    ''' <summary>
    ''' Works on the first selected row rather than on a passed index, so the Delete cell and the
    ''' Remove button both act on whatever the grid has selected; with no rows or no selection
    ''' nothing happens.
    ''' </summary>
    Public Sub DoCleanUp()
        Dim fparent As String = String.Empty
        Dim files As String
        Try
            If HistoryGrid.RowCount > 0 Then
                If HistoryGrid.SelectedRows.Count > 0 Then
                    ' The path is read before the row is removed, because the row and its cells
                    ' are gone afterwards.
                    fparent = HistoryGrid.Rows(HistoryGrid.SelectedRows(0).Index).Cells("ExportPath").Value
                    HistoryGrid.Rows.RemoveAt(HistoryGrid.SelectedRows(0).Index)

                    If IO.Directory.Exists(fparent) Then
                        ' Only files directly in the folder are deleted, since GetFiles without a
                        ' search option does not descend into subfolders.
                        For Each files In IO.Directory.GetFiles(fparent, "*")
                            IO.File.Delete(files)
                        Next
                        ' A non-recursive Directory.Delete succeeds only on an empty folder. Any
                        ' subfolder makes it throw, and the catch then skips the record delete
                        ' below, although the grid row is already gone.
                        IO.Directory.Delete(fparent)
                    End If
                    ' The criterion matches every record with this ExportPath. That can be more
                    ' than the one grid row, because the grid query used Distinct.
                    NTFSAuditorCommon.mGlob.Zap("tblArchiveHistory", mGlob.CurrentPath("Archive.src", True), "ExportPath =" & NTFSAuditorCommon.mGlob.Quotes(fparent))
                End If
            End If
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DoCleanUp")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the report form modally, with one tree node per distinct CSV base name in the export
    ''' folder, the archive name and date as labels, and HistoryWindow set to this form.
    ''' </summary>
    Public Sub LoadReports(ByVal path As String, ByVal rootname As String, ByVal exporteddetails As String)
        Dim grp As New List(Of String)
        Dim item As String
        Try
            Dim reportform As New frmReportForm
            reportform.tvReportList.Nodes.Clear()
            ' grp starts empty, so a missing folder leaves the tree empty and the form still
            ' opens.
            LoadCommonfiles(path, grp)
            For Each item In grp
                reportform.tvReportList.Nodes.Add(item)
            Next
            reportform.HistoryWindow = Me
            reportform.lblArchive.Text = rootname
            reportform.lblArchiveDetails.Text = exporteddetails
            reportform.ShowDialog()
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadReports")
        End Try
    End Sub

    ''' <summary>
    ''' Adds to the caller's list and skips names already present, so calls for several folders
    ''' build one list without repeats; for example, Users.csv found in two folders gives a single
    ''' entry, Users.
    ''' </summary>
    Public Sub LoadCommonfiles(ByVal path As String, ByRef grp As List(Of String))
        Dim files As String
        Try
            If IO.Directory.Exists(path) Then
                For Each files In IO.Directory.GetFiles(path, "*.csv")
                    If Not grp.Contains(IO.Path.GetFileNameWithoutExtension(files)) Then
                        grp.Add(IO.Path.GetFileNameWithoutExtension(files))
                    End If
                Next
            End If
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadCommonfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Hands the grid and column 0, the Archive Name column in query order, to DatabaseHelper
    ''' together with the paint event arguments.
    ''' </summary>
    Private Sub MergeSelectedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        DatabaseHelper.MergeSelectedRow(HistoryGrid, 0, e)
    End Sub

    Private Sub ClearallToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearAllButton.Click
        Dim dlgchoice As DialogResult = DialogResult.None
        Try
            ' Any answer other than Yes leaves the history untouched.
            dlgchoice = MessageBox.Show("Do you want to clear all the history items?", "Clear all", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            If dlgchoice = Windows.Forms.DialogResult.Yes Then
                Call ShowProcessingDialog("ClearEntireHistory")
            End If
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ClearallToolStripButton_Click")
        End Try
    End Sub

    Private Sub RefreshToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
        Try
            For Each row As DataGridViewRow In HistoryGrid.Rows.Cast(Of DataGridViewRow)().ToList() ' a copy: Mono refuses removing from the collection it enumerates
                HistoryGrid.Rows.Remove(row)
            Next
            ' Columns are cleared as well, so that LoadArchiveHistory, run through the load
            ' handler, regenerates the bound columns and adds a single new BTR link column.
            HistoryGrid.Columns.Clear()
            HistoryWinow_Load(sender, New EventArgs)
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshToolStripButton")
        End Try
    End Sub

    Public Sub LoadArchiveHistory()
        Dim da As OleDb.OleDbDataAdapter
        Dim cn As New OleDb.OleDbConnection
        Dim ds As New DataSet
        Dim strSql As String = String.Empty
        Try
            If DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(cn, mGlob.CurrentPath("Archive.src", True)) Then
                ' Distinct over the three columns collapses duplicate records for the same export
                ' into one grid row, and rows without an archive name are left out.
                strSql = "Select Distinct [Archive Name],[Exported Date],[ExportPath] from [tblArchiveHistory] where [Archive Name] Is Not Null"
                da = New OleDb.OleDbDataAdapter(strSql, cn)
                da.Fill(ds, "ExportDetails")
                ' Resetting DataSource to Nothing first drops the previous binding before the new
                ' table is attached.
                HistoryGrid.DataSource = Nothing
                HistoryGrid.DataSource = ds.Tables("ExportDetails")
                AddLinkColumn()
            End If
            ' Runs whether or not the connection opened.
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(cn)
            ' Index 2 is ExportPath, third in the SELECT list; it is hidden from view, while the
            ' cell-click handler and DoCleanUp still read it by name.
            HistoryGrid.Columns(2).Visible = False
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadArchiveHistory")
        End Try
    End Sub

    ''' <summary>
    ''' Called by Clearall before the grid is emptied, against the same Archive.src location that
    ''' LoadArchiveHistory reads.
    ''' </summary>
    Public Sub ClearArchiveHistory()
        Try
            NTFSAuditorCommon.mGlob.Zap("tblArchiveHistory", mGlob.CurrentPath("Archive.src", True), "")
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadArchiveHistory")
        End Try
    End Sub

    Private Sub RemoveHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveButton.Click
        Try
            ' Takes the same path as the Delete cell, so DoCleanUp acts on the currently selected
            ' row.
            Call ShowProcessingDialog("ClearItemHistory")
        Catch ex As Exception
            'Write the error to log file
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveHistory_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Attached to CellPainting but empty, so cells draw with the grid's default painting.
    ''' </summary>
    Private Sub frmHistoryWindow_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles HistoryGrid.CellPainting

    End Sub
End Class
End Namespace
