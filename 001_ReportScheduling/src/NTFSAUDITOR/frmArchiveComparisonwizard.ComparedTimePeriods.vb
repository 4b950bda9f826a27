' Works the comparison wizard's time-period tree, whose top-level report nodes each hold one child
' node per compared domain or server. ApplyTimePeriodAccrossDomainsCompared finds which domains
' lack exported data for the chosen periods and lists them in a ValidationDialog.
' FilterInvalidListItems then turns that dialog's contents into "domain-report" keys, and
' ApplyItemsToApplicableList adds the periods to every domain whose key is not among them. The
' remaining handlers collapse or restore split-container panels, bulk-uncheck list items, and
' build a category tree of archive names.
Imports Pelvera.Reports
Imports System.Data.OleDb
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports Pelvera.UI.ReportViewer
Imports WS = Pelvera.Office.Application.Word
Imports Pelvera.Office.Application
Imports Pelvera.Office.Application.WindowsManagement
Imports System.Threading.Thread

Namespace NTFSAUDITOR
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A node counts as a report node only when its Name is "Comptimeperiodreport" followed by its
    ''' own Text. For example, with Text "Perms", child "DOM1" and itemtoapply {"P1","P2"}, a
    ''' missing "P2" among DOM1-Perms' exported periods adds DOM1 to the list once. AddItemsAsGroup
    ''' runs for every top-level node, even one that is not a report node, and listofreports is
    ''' cleared after each node.
    ''' </summary>
    Public Sub ApplyTimePeriodAccrossDomainsCompared(ByVal itemtoapply As List(Of String))
        Dim listofreports As New List(Of String)
        Dim objvaldgbox As New ValidationDialog
        Dim Catlist As New List(Of String)
        Dim tempcutreports As New List(Of String)
        Try
            For Each trnode As TreeNode In trvCompTimeSelection.Nodes
                'Finding Comptimeperiodreport Node
                If trnode.Name = "Comptimeperiodreport" & trnode.Text Then
                    'Foreach domain node finds whether the time period is there or not

                    For Each subnode As TreeNode In trvCompTimeSelection.Nodes("Comptimeperiodreport" & trnode.Text).Nodes
                        tempcutreports = New List(Of String)
                        Dim compdomainnode As String = String.Empty
                        compdomainnode = subnode.Text & "-" & trnode.Text
                        tempcutreports = GetExportedTimeperiods(compdomainnode)
                        For Each itm As String In itemtoapply
                            If Not ISItemPresent_InList(itm, tempcutreports) Then
                                If Not listofreports.Contains(subnode.Text) Then listofreports.Add(subnode.Text)
                            End If
                        Next
                    Next
                End If
                AddItemsAsGroup(trnode.Text, listofreports, objvaldgbox)
                listofreports.Clear()
            Next
            ' If no domain is missing data, the dialog is never shown and its DialogResult stays
            ' None, which the next test accepts. In that case the ignore list is empty and the
            ' periods go to every domain.
            If objvaldgbox.ReportListView.Items.Count > 0 Then
                objvaldgbox.MessageLabel.Text = "The following shows the list of reports with servers/domains that don't have any data for the selected time period.Time period will be applied only to applicable servers"
                objvaldgbox.Text = "Report list"
                objvaldgbox.Height = 350
                objvaldgbox.ShowDialog()
            End If
            If objvaldgbox.DialogResult = Windows.Forms.DialogResult.OK Or objvaldgbox.DialogResult = Windows.Forms.DialogResult.None Then
                Dim lstcomparedtimper As New List(Of String)
                ' The dialog keeps only the entries left in its groups, and those become the keys
                ' excluded by ApplyItemsToApplicableList.
                FilterInvalidListItems(objvaldgbox, lstcomparedtimper)
                ApplyItemsToApplicableList(itemtoapply, lstcomparedtimper)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyTimePeriodAccrossDomainsCompared")
        Finally
            ' The dialog is disposed here whether it was shown or not, and also after an error.
            objvaldgbox.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Each key is the item text, a hyphen, then the group Name. This has the same shape as the
    ''' subnode-trnode key that ApplyItemsToApplicableList tests. Duplicate keys are skipped.
    ''' </summary>
    Public Sub FilterInvalidListItems(ByVal objdialog As ValidationDialog, ByRef comparedlist As List(Of String))
        Try
            For Each trgr As ListViewGroup In objdialog.ReportListView.Groups
                For Each tritem As ListViewItem In trgr.Items
                    If Not comparedlist.Contains(tritem.Text & "-" & trgr.Name) Then comparedlist.Add(tritem.Text & "-" & trgr.Name)
                Next
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FilterInvalidListItems")
        End Try
    End Sub

    ''' <summary>
    ''' This walks the same report-node filter as ApplyTimePeriodAccrossDomainsCompared. A domain is
    ''' skipped only when "subnode.Text-trnode.Text" is found in itemstoignore.
    ''' </summary>
    Public Sub ApplyItemsToApplicableList(ByVal itemstoapply As List(Of String), ByVal itemstoignore As List(Of String))
        Try
            For Each trnode As TreeNode In trvCompTimeSelection.Nodes
                'Finding Comptimeperiodreport Node
                If trnode.Name = "Comptimeperiodreport" & trnode.Text Then
                    'Foreach domain node applies the time period unless it is in itemstoignore
                    For Each subnode As TreeNode In trvCompTimeSelection.Nodes("Comptimeperiodreport" & trnode.Text).Nodes
                        If Not ISItemPresent_InList(subnode.Text & "-" & trnode.Text, itemstoignore) Then
                            AddTimePeriodtoDomainCompared(subnode, itemstoapply)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyItemsToApplicableList")
        End Try
    End Sub

    ''' <summary>
    ''' Only items whose Checked equals clearall are changed, and they are set to nodestment. The
    ''' call (True, False) unchecks every checked item, while unchecked items are left alone.
    ''' </summary>
    Private Sub SetItemsChecked(ByVal objlistview As ListView, ByVal clearall As Boolean, ByVal nodestment As Boolean)
        Try
            For Each litem As ListViewItem In objlistview.Items
                If litem.Checked = clearall Then
                    litem.Checked = nodestment
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ClearAllItems")
        End Try
    End Sub

    ''' <summary>
    ''' RightSplitContainer's second panel is hidden and toolstripShowReport is shown, so the user
    ''' can bring the panel back. ShowComparisonPanel reverses both steps.
    ''' </summary>
    Private Sub CollapseComparisonPanel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TlbutHide.Click
        Try
            RightSplitContainer.Panel2Collapsed = True
            toolstripShowReport.Visible = True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripButton3_Click")
        End Try
    End Sub


    Private Sub ShowComparisonPanel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolstripShow.Click
        Try
            RightSplitContainer.Panel2Collapsed = False
            toolstripShowReport.Visible = False
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "toolstripShowReports_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Despite the handler name, this collapses OuterSplitContainer's second panel and reveals
    ''' ToolStripShowCompReports. HideCompReportsStrip undoes both.
    ''' </summary>
    Private Sub ShowCompReportsStrip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideCompReportsButton.Click
        Try
            OuterSplitContainer.Panel2Collapsed = True
            ToolStripShowCompReports.Visible = True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripButton2_Click_2")
        End Try
    End Sub

    Private Sub HideCompReportsStrip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowCompReportsButton.Click
        Try
            OuterSplitContainer.Panel2Collapsed = False
            ToolStripShowCompReports.Visible = False
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToolStripButton3_Click_1")
        End Try
    End Sub

    ''' <summary>
    ''' No Handles clause is attached here. The method acts only when the box becomes checked,
    ''' unchecking every checked archive item, and clearing the box changes nothing.
    ''' </summary>
    Private Sub OnClearAllCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If ChkSelallCompSelByArchives.Checked Then
                SetItemsChecked(lstvArchiveNameCompSelByArchives, True, False)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkClearAll_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' The tree is rebuilt from scratch on each call. When allreports is empty, a single
    ''' placeholder root is shown instead.
    ''' </summary>
    Private Sub LoadTreeviewItemsByCategory(ByVal itemstobeloaded As List(Of String), ByVal allreports As List(Of String), ByVal Catnode As String, ByVal objtreeview As TreeView)
        Try
            objtreeview.Nodes.Clear()
            If allreports.Count <> 0 Then
                objtreeview.Nodes.Add("ArchiveNamesRootNode", Catnode)
                ' Blank names are skipped. Each name gets a child node, and every report
                ' containing that name as a case-sensitive substring goes beneath it. For example,
                ' "Audit" collects "Audit_A" and "Audit_B" but not "Other".
                For Each rptname As String In itemstobeloaded
                    If rptname <> "" Then
                        objtreeview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" & rptname, rptname)
                        For Each rptname1 As String In allreports
                            If Not String.IsNullOrEmpty(rptname1) Then
                                If rptname1.Contains(rptname) Then
                                    ' Keying on the full report name stops the same report from
                                    ' being added twice under one category node.
                                    If Not objtreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rptname).Nodes.ContainsKey("ArchiveNamesSubNodes1" + rptname1) Then _
                                    objtreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & rptname).Nodes.Add("ArchiveNamesSubNodes1" + rptname1, rptname1)
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                objtreeview.Nodes.Add("ArchiveNamesRootNode", "There are no reports available for the selected item")
            End If

            ' If itemstobeloaded is empty while allreports is not, only the bare root node is
            ' expanded.
            objtreeview.ExpandAll()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItemsbyCategory")
        End Try
    End Sub

End Class
End Namespace
