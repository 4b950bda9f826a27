' Lets the user match a list of chosen servers or domains against each report in the
' dgServerSelByreports grid, and pick reference and comparison time periods for those reports in
' two tree views. The combo box CboRepSelByreports decides the source. "Domain reports" look up
' their sources in the archive history database through ADODB, and other reports read their
' servers from the export settings XML file. ApplyCommonItem_Compared first collects, per report,
' the items that report does not have and shows them grouped in a ValidationDialog. It then calls
' ApplyServers, which writes only the matching items into each grid row. The tree-view handlers
' and helpers keep each report node limited to one reference server and its selected period, and
' enable the add and remove buttons based on the kind of node selected.
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    Public Sub ApplyCommonItem_Compared(ByVal itemlist As List(Of String))
        ' The dialog is created up front so that the Finally block can dispose of it whether or
        ' not it was ever shown.
        Dim objvaldialog As New ValidationDialog
        objProgressDlg.Close()
        ' Both shared lists are emptied here and again after every row, so each report's group
        ' holds only its own missing items, and both lists are empty when the method returns.
        ReportsWithUnapplicableServers.Clear()
        UnapplicableServers.Clear()
        objvaldialog.ReportListView.Items.Clear()

        Try
            For i = 0 To dgServerSelByreports.Rows.Count - 1

                Dim objlist As New List(Of String)
                Dim objServerdictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
                Dim ObjServerlistdata As String = String.Empty


                ' The grid rows compare against domains when the combo box shows "Domain reports",
                ' and against servers for any other selection.
                If CboRepSelByreports.SelectedItem = "Domain reports" Then
                    GetDomians_ForSelectedReport(dgServerSelByreports.Rows(i).Cells("ReportName").Value, objlist)
                    For Each ObjServerlistdata In itemlist
                        ' An item is recorded as not applicable when the report's domain list has
                        ' no case-insensitive match for it. For example, with itemlist
                        ' {"DOM1","DOM2"} and a report that only has "dom2", "DOM1" is recorded.
                        If ISItemPresent_InList(ObjServerlistdata, objlist) = False Then
                            If UnapplicableServers.Contains(ObjServerlistdata) = False Then
                                UnapplicableServers.Add(ObjServerlistdata)
                            End If
                        End If
                    Next
                    If UnapplicableServers.Count > 0 Then
                        If ReportsWithUnapplicableServers.Contains(dgServerSelByreports.Rows(i).Cells("ReportName").Value) = False Then
                            ReportsWithUnapplicableServers.Add(dgServerSelByreports.Rows(i).Cells("ReportName").Value)
                        End If
                    End If
                    If UnapplicableServers.Count > 0 Then
                        ' Adds a ListView group named after the report, holding the items that
                        ' report lacks.
                        AddItemsAsGroup(dgServerSelByreports.Rows(i).Cells("ReportName").Value, UnapplicableServers, objvaldialog)
                    End If
                    UnapplicableServers.Clear()
                    ReportsWithUnapplicableServers.Clear()
                Else
                    GetServersForSelectedReport(dgServerSelByreports.Rows(i).Cells("ReportName").Value, objServerdictionary)
                    For Each ObjServerlistdata In itemlist
                        ' The same check is made on the server side, against the dictionary values
                        ' loaded from the XML settings.
                        If IsitemPresent_InDictionary(ObjServerlistdata, objServerdictionary) = False Then
                            If UnapplicableServers.Contains(ObjServerlistdata) = False Then
                                UnapplicableServers.Add(ObjServerlistdata)
                            End If
                        End If

                    Next
                    If UnapplicableServers.Count > 0 Then
                        If ReportsWithUnapplicableServers.Contains(dgServerSelByreports.Rows(i).Cells("ReportName").Value) = False Then
                            ReportsWithUnapplicableServers.Add(dgServerSelByreports.Rows(i).Cells("ReportName").Value)
                        End If
                    End If
                    If UnapplicableServers.Count > 0 Then
                        AddItemsAsGroup(dgServerSelByreports.Rows(i).Cells("ReportName").Value, UnapplicableServers, objvaldialog)
                    End If
                    UnapplicableServers.Clear()
                    ReportsWithUnapplicableServers.Clear()

                End If

            Next
            objvaldialog.MessageLabel.Text = "The following shows the list of server(s) not applicable for the selcted report(s).Only the server(s) applicable will be applied to the report(s)."
            objvaldialog.Text = "Report list"
            objvaldialog.Height = 350
            ' The dialog only opens when at least one report lacks at least one item, so a fully
            ' matching selection skips the prompt entirely.
            If objvaldialog.ReportListView.Items.Count > 0 Then
                objvaldialog.ShowDialog()
            End If

            ' A dialog that was never shown keeps DialogResult.None, so this branch also runs when
            ' nothing was missing. Any other result, such as a cancel, leaves the grid untouched.
            If objvaldialog.DialogResult = Windows.Forms.DialogResult.OK Or objvaldialog.DialogResult = Windows.Forms.DialogResult.None Then
                ApplyServers(itemlist)
            End If

        Catch ex As Exception

        Finally
            objvaldialog.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Rewrites each grid row's "Compdomain" or "Compserver" cell so that it lists, one per line,
    ''' only the chosen items that the row's report actually has. Any exception is swallowed, which
    ''' can leave the rows before it updated and the rest unchanged.
    ''' </summary>
    Public Sub ApplyServers(ByVal itemlist As List(Of String))
        ApplicableServersByReport.Clear()
        Try
            For i = 0 To dgServerSelByreports.Rows.Count - 1

                Dim objlist As New List(Of String)
                Dim objServerdictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
                Dim ObjServerlistdata As String = String.Empty


                If CboRepSelByreports.SelectedItem = "Domain reports" Then
                    ' The cell is reset first, so the result never contains items from an earlier
                    ' call.
                    dgServerSelByreports.Rows(i).Cells("Compdomain").Value = ""
                    GetDomians_ForSelectedReport(dgServerSelByreports.Rows(i).Cells("ReportName").Value, objlist)
                    For Each ObjServerlistdata In itemlist
                        If ISItemPresent_InList(ObjServerlistdata, objlist) = True Then
                            ' Each match is appended with a trailing newline. For itemlist
                            ' {"DOM1","DOM2"} and a report with only DOM2, the cell ends up as
                            ' "DOM2" followed by a newline.
                            dgServerSelByreports.Rows(i).Cells("Compdomain").Value = dgServerSelByreports.Rows(i).Cells("Compdomain").Value & ObjServerlistdata & vbNewLine
                        End If
                    Next
                Else
                    dgServerSelByreports.Rows(i).Cells("Compserver").Value = ""
                    GetServersForSelectedReport(dgServerSelByreports.Rows(i).Cells("ReportName").Value, objServerdictionary)
                    For Each ObjServerlistdata In itemlist
                        If IsitemPresent_InDictionary(ObjServerlistdata, objServerdictionary) = True Then
                            dgServerSelByreports.Rows(i).Cells("Compserver").Value = dgServerSelByreports.Rows(i).Cells("Compserver").Value & ObjServerlistdata & vbNewLine
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Returns True when itemname equals any list entry after both are upper-cased, so "srv01"
    ''' matches "SRV01". An empty list gives False, and an exception is shown in a message box
    ''' before False is returned.
    ''' </summary>
    Public Function ISItemPresent_InList(ByVal itemname As String, ByVal listtocheck As List(Of String)) As Boolean
        Dim Target_found As Boolean = False
        Try
            For Each Item_To_traverse In listtocheck
                Dim itemnametraverse As String = String.Empty
                Dim itemvalue As String = String.Empty
                itemvalue = itemname
                itemvalue = itemvalue.ToUpper()
                itemnametraverse = Item_To_traverse.ToUpper()
                If String.Equals(itemvalue, itemnametraverse) Then
                    Target_found = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsitemPresent_InList")
        End Try
        Return Target_found
    End Function
    ''' <summary>
    ''' Works like ISItemPresent_InList but searches the dictionary's values rather than its keys,
    ''' and an exception yields False silently.
    ''' </summary>
    Public Function IsitemPresent_InDictionary(ByVal itemname As String, ByVal listtocheck As Dictionary(Of String, String)) As Boolean
        Dim Target_found As Boolean = False
        Try
            For Each Item_To_traverse In listtocheck.Values()
                Dim itemnametraverse As String = String.Empty
                Dim itemvalue As String = String.Empty
                itemvalue = itemname
                itemvalue = itemvalue.ToUpper()
                itemnametraverse = Item_To_traverse.ToUpper()
                If String.Equals(itemvalue, itemnametraverse) Then
                    Target_found = True
                    Exit For
                End If
            Next

        Catch ex As Exception
        End Try
        Return Target_found
    End Function

    ''' <summary>
    ''' Puts the given servers into a new ListView group keyed and titled by the report name. It
    ''' also raises the form's ShowInvalidreportgroup flag, even when serverlist is empty.
    ''' </summary>
    Public Sub AddItemsAsGroup(ByVal reportname As String, ByVal serverlist As List(Of String), ByVal validationdlg As ValidationDialog)
        Dim Reportgroup As New ListViewGroup(reportname, reportname)
        Try
            validationdlg.ReportListView.Groups.Add(Reportgroup)
            ShowInvalidreportgroup = True
            For Each ObjServerlistdata In serverlist
                ' Each item key is the report name joined to the server name, so the same server
                ' can appear under several reports. For example, "Rpt1" and "SRV01" give the key
                ' "Rpt1SRV01", and a repeat of that pair is skipped.
                If validationdlg.ReportListView.Items.ContainsKey(reportname & ObjServerlistdata) = False Then
                    validationdlg.ReportListView.Items.Add(reportname & ObjServerlistdata, ObjServerlistdata, "").Group = Reportgroup
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Checks the first entry in the dialog's ServerListBox that equals the trimmed item.
    ''' Object.Equals needs an exact match, so differences in letter case are not ignored here.
    ''' </summary>
    Public Sub CheckPreviousItemsReference(ByVal itemtocheck As String, ByVal objdialog As frmServerSelection)
        Try
            For i = 0 To objdialog.ServerListBox.Items.Count - 1
                If Object.Equals(itemtocheck.Trim(), objdialog.ServerListBox.Items(i)) Then
                    objdialog.ServerListBox.SetItemChecked(i, True)
                    Exit For
                End If
            Next


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Checks every list-box entry that matches an item in itemstocheck, with no trimming and only
    ''' the first match per item. It then calls IsAllListitemSelected, which resets the dialog's
    ''' IsUserInput_Checkbox flag.
    ''' </summary>
    Public Sub CheckPreviousItems_Compared(ByVal itemstocheck As List(Of String), ByVal objdialog As frmServerSelection)
        Try
            For Each obj In itemstocheck
                For i = 0 To objdialog.ServerListBox.Items.Count - 1

                    If Object.Equals(obj, objdialog.ServerListBox.Items(i)) Then
                        objdialog.ServerListBox.SetItemChecked(i, True)
                        Exit For
                    End If
                Next
            Next
            IsAllListitemSelected(objdialog)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sets the dialog's IsUserInput_Checkbox to False. No Return is executed, so the function
    ''' gives the Boolean default, False.
    ''' </summary>
    Public Function IsAllListitemSelected(ByVal objtocheck As frmServerSelection) As Boolean
        Try

            Dim obj As CheckedListBox.CheckedItemCollection
            obj = objtocheck.ServerListBox.CheckedItems
            objtocheck.IsUserInput_Checkbox = False

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Fills ApplicableDomainList, passed ByRef and cleared first, with the distinct source names
    ''' archived for the report in the Archive.src database. On any failure the error is logged and
    ''' the list keeps whatever was added so far.
    ''' </summary>
    Public Sub GetDomians_ForSelectedReport(ByVal reportname As String, ByRef ApplicableDomainList As List(Of String))
        Dim Objconnection As Object = Nothing
        Dim ObjRecordset As Object = Nothing
        Dim strquery As String = String.Empty

        Try
            ApplicableDomainList.Clear()
            Objconnection = CreateObject("ADODB.Connection")
            ObjRecordset = CreateObject("ADODB.RecordSet")
            ' The recordset is only closed when the connection opened, while CloseConnection is
            ' called in both cases.
            If NTFSAuditorCommon.mGlob.OpenConnection(Objconnection, NTFSAuditorCommon.mGlob.CurrentPath("Archive.src", True)) = True Then

                ' The report name goes through mGlob.Quotes before it is joined into the SQL text.
                strquery = "Select distinct [Source Name] from [tblArchiveHistory] where [ReportName]=" & NTFSAuditorCommon.mGlob.Quotes(reportname)
                If NTFSAuditorCommon.mGlob.OpenRecordSet(ObjRecordset, strquery, Objconnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                    While Not ObjRecordset.eof
                        ' The query already uses DISTINCT, but the Contains check also keeps exact
                        ' duplicates out of the list.
                        If ApplicableDomainList.Contains(ObjRecordset("Source Name").Value) = False Then
                            ApplicableDomainList.Add(ObjRecordset("Source Name").Value)
                        End If
                        ObjRecordset.MoveNext()
                    End While
                End If
                Call NTFSAuditorCommon.mGlob.CloseRecordset(ObjRecordset, True)
            End If
            Call NTFSAuditorCommon.mGlob.CloseConnection(Objconnection)

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDomians_ForSelectedReport")
        Finally
            If Not Objconnection Is Nothing Then
                Objconnection = Nothing
            End If
            If Not ObjRecordset Is Nothing Then
                ObjRecordset = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills ApplicableDictionary, passed ByRef and cleared first, with the servers listed for the
    ''' report in the export settings XML. Each server name is both the key and the value, so
    ''' duplicates collapse into one entry.
    ''' </summary>
    Public Sub GetServersForSelectedReport(ByVal reportname As String, ByRef ApplicableDictionary As Dictionary(Of String, String))

        Dim objdata_set As New DataSet("Test")
        Dim SERVER_NAME As String = String.Empty
        Try
            ApplicableDictionary.Clear()
            objdata_set.ReadXml(NTFSAuditorCommon.mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            Dim objdatarow() As System.Data.DataRow
            ' Single quotes in the report name are doubled so that the DataTable.Select filter
            ' stays a valid string literal. For example, O'Neil becomes 'O''Neil'.
            objdatarow = objdata_set.Tables(0).Select("[ReportName]='" & Replace(reportname, "'", "''") & "'")
            For Each obj As System.Data.DataRow In objdatarow
                SERVER_NAME = String.Empty
                ' The server name is read from the second column (index 1) of each matching row.
                SERVER_NAME = obj.Item(1).ToString()
                ' The same variable is passed as both arguments, and whatever it holds afterwards
                ' becomes the dictionary key and value.
                GetRootCategory_ForServerReports(SERVER_NAME, SERVER_NAME)
                If ApplicableDictionary.ContainsKey(SERVER_NAME) = False Then
                    ApplicableDictionary.Add(SERVER_NAME, SERVER_NAME)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the reference time-period tree from the grid. It first drops report nodes whose
    ''' text is not in ReportNames, then adds or updates one node per grid row with that row's
    ''' reference domain or server. A null cell value raises an exception inside ToString, which is
    ''' swallowed.
    ''' </summary>
    Public Sub LoadReports_For_RefTimePeriodSelection()

        Try
            If dgServerSelByreports.RowCount > 0 Then
                CleanupReports_ForRefTimePeriodSelction(ReportNames)
                If CboRepSelByreports.SelectedItem = "Domain reports" Then
                    For Each row As DataGridViewRow In dgServerSelByreports.Rows
                        LoadItemsReferenceServerByreports(row.Cells("ReportName").Value.ToString(), row.Cells("Refdomain").Value.ToString())
                    Next
                    ' Since the grid has at least one row, the loop has added at least one report
                    ' node, so Nodes(0) exists here.
                    trvRefServerTimeSelByreports.SelectedNode = trvRefServerTimeSelByreports.Nodes(0)
                    trvRefServerTimeSelByreports.ExpandAll()
                ElseIf CboRepSelByreports.SelectedItem = "Server reports" Then
                    For Each row As DataGridViewRow In dgServerSelByreports.Rows
                        LoadItemsReferenceServerByreports(row.Cells("ReportName").Value.ToString(), row.Cells("RefServer").Value.ToString())
                    Next
                    trvRefServerTimeSelByreports.SelectedNode = trvRefServerTimeSelByreports.Nodes(0)
                    trvRefServerTimeSelByreports.ExpandAll()
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Removes every top-level report node whose text has no case-insensitive match in itemlist.
    ''' </summary>
    Public Sub CleanupReports_ForRefTimePeriodSelction(ByVal itemlist As List(Of String))

        Try
            If trvRefServerTimeSelByreports.Nodes.Count > 0 Then
                ' The loop runs backwards so that removing a node does not shift the indexes of
                ' the nodes still to be visited.
                For i As Integer = trvRefServerTimeSelByreports.Nodes.Count - 1 To 0 Step -1
                    Dim reportnode As TreeNode = trvRefServerTimeSelByreports.Nodes(i)
                    If Not ISItemPresent_InList(reportnode.Text, itemlist) Then
                        reportnode.Remove()
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Does the same pruning as the reference version, but on the comparison tree.
    ''' </summary>
    Public Sub CleanupReports_ForCompTimePeriodSelction(ByVal itemlist As List(Of String))

        Try
            If trvCompTimeSelection.Nodes.Count > 0 Then
                For i As Integer = trvCompTimeSelection.Nodes.Count - 1 To 0 Step -1
                    Dim reportnode As TreeNode = trvCompTimeSelection.Nodes(i)
                    If Not ISItemPresent_InList(reportnode.Text, itemlist) Then
                        reportnode.Remove()
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure a report node exists, keyed "Reftimeperiodreport" plus the report name, and holds
    ''' the reference server as its only child.
    ''' </summary>
    Public Sub LoadItemsReferenceServerByreports(ByVal reportname As String, ByVal servername As String)
        Try
            If trvRefServerTimeSelByreports.Nodes.ContainsKey("Reftimeperiodreport" & reportname) = False Then
                trvRefServerTimeSelByreports.Nodes.Add("Reftimeperiodreport" & reportname, reportname)
            End If
            If trvRefServerTimeSelByreports.Nodes("Reftimeperiodreport" & reportname).Nodes.ContainsKey("Reftimeperiodserver" & servername) = False Then
                ' When the reference server changes, all children are cleared first. This keeps
                ' one server per report, but it also discards any time period already selected
                ' beneath the old server.
                trvRefServerTimeSelByreports.Nodes("Reftimeperiodreport" & reportname).Nodes.Clear()
                trvRefServerTimeSelByreports.Nodes("Reftimeperiodreport" & reportname).Nodes.Add("Reftimeperiodserver" & servername, servername.Trim())
            End If

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadItemsReferenceServerByreports")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the report node to the comparison tree if needed, then adds each server that is not
    ''' already a child. Unlike the reference tree, existing children are kept, so servers build up
    ''' over calls.
    ''' </summary>
    Public Sub LoadItems_ComapredServer_byreports(ByVal reportname As String, ByVal serverlist As List(Of String))
        Dim serverlistTotraverse As String = String.Empty
        Try
            If trvCompTimeSelection.Nodes.ContainsKey("Comptimeperiodreport" & reportname) = False Then
                trvCompTimeSelection.Nodes.Add("Comptimeperiodreport" & reportname, reportname)
            End If


            For Each serverlistTotraverse In serverlist
                If trvCompTimeSelection.Nodes("Comptimeperiodreport" & reportname).Nodes.ContainsKey("Comptimeperiodserver" & serverlistTotraverse) = False Then
                    trvCompTimeSelection.Nodes("Comptimeperiodreport" & reportname).Nodes.Add("Comptimeperiodserver" & serverlistTotraverse, serverlistTotraverse.Trim())
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ProcessPendingItems(ByVal strbuttontext As String, ByVal objTreeview As List(Of String))
        Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Node kinds are told apart by rebuilding the expected key, prefix plus node text, and
    ''' comparing it with the node's Name. A node that matches none of the three prefixes leaves
    ''' both buttons as they were.
    ''' </summary>
    Private Sub OnReportTreeAfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvRefServerTimeSelByreports.AfterSelect
        Try
            ' A report-level node disables both buttons.
            If e.Node.Name = "Reftimeperiodreport" & e.Node.Text Then
                cmdRemoveRefServerTimeByreports.Enabled = False
                cmdAddRefServerTimeByreports.Enabled = False

            ElseIf e.Node.Name = "RefTimePeriodSelected" & e.Node.Text Then
                ' A chosen reference period enables only Export; a server node enables
                ' cmdAddRefServerTimeByreports, which opens the time-period selection.
                cmdAddRefServerTimeByreports.Enabled = False
                cmdRemoveRefServerTimeByreports.Enabled = True
            ElseIf e.Node.Name = "Reftimeperiodserver" & e.Node.Text Then
                cmdRemoveRefServerTimeByreports.Enabled = False
                cmdAddRefServerTimeByreports.Enabled = True
            End If
        Catch exp As Exception

        End Try

    End Sub
    Private Sub OnReportTreeNodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvRefServerTimeSelByreports.NodeMouseClick
        Try
            ' A report node disables both buttons here as well, but unlike the AfterSelect
            ' handler, any node that is neither a report nor a selected period falls through to
            ' the Else branch.
            If e.Node.Name = "Reftimeperiodreport" & e.Node.Text Then
                cmdRemoveRefServerTimeByreports.Enabled = False
                cmdAddRefServerTimeByreports.Enabled = False

            ElseIf e.Node.Name = "RefTimePeriodSelected" & e.Node.Text Then
                cmdAddRefServerTimeByreports.Enabled = False
                cmdRemoveRefServerTimeByreports.Enabled = True
            Else
                ' Every other node below report level enables cmdAddRefServerTimeByreports on a click.
                cmdRemoveRefServerTimeByreports.Enabled = False
                cmdAddRefServerTimeByreports.Enabled = True
            End If

        Catch exp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the shared time-period dialog with the periods exported for the selected server under
    ''' its parent report, and shows it. The first checked period then becomes the reference period
    ''' under that server node. This relies on the selected node having a parent, which holds for
    ''' the server nodes that enable this button.
    ''' </summary>
    Private Sub OnSelectTimePeriodClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddRefServerTimeByreports.Click
        Try
            If CboRepSelByreports.SelectedItem = "Domain reports" Then
                objtimeperiodselection.TimePeriodList.Items.Clear()
                Dim objlist As New List(Of String)
                Dim objlisttag As New Dictionary(Of String, String)
                ' The lookup key is the server text, a hyphen and the report text. For example,
                ' server "DC1" under report "Perms" gives "DC1-Perms". The returned dictionary
                ' maps each listed period to the tag value stored with it.
                objlisttag = GetExportedTimeperiodsUsingDictionary(trvRefServerTimeSelByreports.SelectedNode.Text & "-" & trvRefServerTimeSelByreports.SelectedNode.Parent.Text, objlist)
                Dim ObjSingleServer As String = String.Empty
                For Each ObjSingleServer In objlist
                    objtimeperiodselection.TimePeriodList.Items.Add(ObjSingleServer)
                Next

                ' Hiding Select All and Clear All, together with IsReferenceTimePeriod, sets the
                ' dialog up for picking a single reference period.
                objtimeperiodselection.SelectAllButton.Visible = False
                objtimeperiodselection.ClearAllButton.Visible = False
                objtimeperiodselection.IsReferenceTimePeriod = True
                objtimeperiodselection.Text = trvRefServerTimeSelByreports.SelectedNode.Parent.Text
                objtimeperiodselection.SelectionLabel.Text = "Select time periods for" & Space(1) & trvRefServerTimeSelByreports.SelectedNode.Text
                objtimeperiodselection.ShowDialog()
                If objtimeperiodselection.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim ObjVal As String = String.Empty
                    ' Only the first checked period is used. If none is checked, CheckedItems(0)
                    ' throws and the exception is swallowed. If the period is not in the
                    ' dictionary, ObjVal stays Nothing.
                    objlisttag.TryGetValue(objtimeperiodselection.TimePeriodList.CheckedItems(0).ToString, ObjVal)
                    AddTimePeriodtoDomainReferenceTest(trvRefServerTimeSelByreports.SelectedNode, objtimeperiodselection.TimePeriodList.CheckedItems(0).ToString, ObjVal)
                End If
            ElseIf CboRepSelByreports.SelectedItem = "Server reports" Then
                objtimeperiodselection.TimePeriodList.Items.Clear()
                Dim objlist As New List(Of String)
                ' On the server side, only the list of period names is fetched, so the added node
                ' carries no tag.
                objlist = GetExportedTimeperiods(trvRefServerTimeSelByreports.SelectedNode.Text & "-" & trvRefServerTimeSelByreports.SelectedNode.Parent.Text)
                Dim ObjSingleServer As String = String.Empty
                For Each ObjSingleServer In objlist
                    objtimeperiodselection.TimePeriodList.Items.Add(ObjSingleServer)
                Next

                objtimeperiodselection.SelectAllButton.Visible = False
                objtimeperiodselection.ClearAllButton.Visible = False
                objtimeperiodselection.IsReferenceTimePeriod = True
                objtimeperiodselection.Text = trvRefServerTimeSelByreports.SelectedNode.Parent.Text
                objtimeperiodselection.SelectionLabel.Text = "Select time periods for" & Space(1) & trvRefServerTimeSelByreports.SelectedNode.Text
                objtimeperiodselection.ShowDialog()
                If objtimeperiodselection.DialogResult = Windows.Forms.DialogResult.OK Then
                    AddTimePeriodtoDomain_Reference(trvRefServerTimeSelByreports.SelectedNode, objtimeperiodselection.TimePeriodList.CheckedItems(0).ToString)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces any period under the server node with the single given period. Because the clear
    ''' comes first, the ContainsKey test that follows is always False.
    ''' </summary>
    Public Sub AddTimePeriodtoDomain_Reference(ByVal currentnode As TreeNode, ByVal itemtoadd As String)
        Try
            currentnode.Nodes.Clear()
            If currentnode.Nodes.ContainsKey("RefTimePeriodSelected" & itemtoadd) = False Then
                currentnode.Nodes.Add("RefTimePeriodSelected" & itemtoadd, itemtoadd)
            End If
            currentnode.ExpandAll()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Does the same as AddTimePeriodtoDomain_Reference but also stores itemtag on the new node's
    ''' Tag, and logs failures instead of swallowing them.
    ''' </summary>
    Public Sub AddTimePeriodtoDomainReferenceTest(ByVal currentnode As TreeNode, ByVal itemtoadd As String, ByVal itemtag As String)
        Try
            currentnode.Nodes.Clear()
            If currentnode.Nodes.ContainsKey("RefTimePeriodSelected" & itemtoadd) = False Then
                currentnode.Nodes.Add("RefTimePeriodSelected" & itemtoadd, itemtoadd).Tag = itemtag
            End If
            currentnode.ExpandAll()
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddTimePeriodtoDomainReferenceTest")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the node's children with one "CompTimePeriodSelected" node per distinct period in
    ''' itemtoadd. Exact duplicates are skipped by key, so {"Q1","Q1","Q2"} yields two nodes.
    ''' </summary>
    Public Sub AddTimePeriodtoDomainCompared(ByVal currentnode As TreeNode, ByVal itemtoadd As List(Of String))
        Try
            currentnode.Nodes.Clear()
            For Each obj In itemtoadd
                If currentnode.Nodes.ContainsKey("CompTimePeriodSelected" & obj) = False Then
                    currentnode.Nodes.Add("CompTimePeriodSelected" & obj, obj)
                End If
            Next
            currentnode.ExpandAll()
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddTimePeriodtoDomainCompared")
        End Try
    End Sub
End Class
End Namespace
