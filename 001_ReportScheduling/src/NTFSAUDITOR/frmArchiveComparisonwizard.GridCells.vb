' Lets the user pick, for each report row in a grid, one reference server or domain and any number
' of compared servers or domains, using the single shared selection dialog objProgressDlg. Cell
' clicks fill that dialog with the report's candidates, pre-check any earlier choice, and write
' the checked items back into the cell as CRLF-terminated text. After every click the tree view is
' rebuilt from the grid, giving a report → reference → compared hierarchy. The dialog's
' apply-to-reports event reads its checked items and the IsReference flag set when it was opened.
' For a reference choice it tries the same value on every row, collecting reports that cannot take
' it in the shared lists UnapplicableServers and ReportsWithUnapplicableServers.
Imports System.Text
Imports DirectoryServices = Pelvera.DirectoryServices
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports NTFSAUDITOR.Common
Imports NTFSAUDITOR.CDirectorySecInfo
Imports NtfsSecurityAuditor
Imports System.Security.AccessControl
Namespace NTFSAUDITOR
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

#Region "variables"

#End Region

#Region "Vista Style Checkbox in datagrid modifications"

    ''' <summary>
    ''' Picks the action from the clicked column's name. For each value column, the dialog is
    ''' refilled with candidates for the row's report, the earlier choice is pre-checked, and on OK
    ''' the cell is rewritten.
    ''' </summary>
    Private Sub HandleCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgServerSelByreports.CellClick

        ' Header clicks arrive with RowIndex -1 and are ignored, but the tree below is still
        ' rebuilt.
        If e.RowIndex >= 0 Then
            If (dgServerSelByreports.Columns(e.ColumnIndex).Name = "Refserver") Then
                Dim refservers As New Dictionary(Of String, String)
                ' Candidates come from the report named in the same row's ReportName cell, so each
                ' row offers only its own report's servers.
                GetServersForSelectedReport(dgServerSelByreports.Rows(e.RowIndex).Cells("ReportName").Value, refservers)
                ' IsReference must be set before the dialog opens, because ApplyToall reads it
                ' later to choose between the reference and compared apply routines.
                objProgressDlg.IsReference = True
                objProgressDlg.AddNodesFromdictionary(refservers)
                ' Select All and Clear All are hidden here because only the first checked item is
                ' kept when the dialog returns OK.
                objProgressDlg.SelectAllButton.Visible = False
                objProgressDlg.ClearAllButton.Visible = False
                objProgressDlg.Text = "Select reference server"
                ' A cell whose text is "Add" counts as having no earlier choice, so nothing is
                ' pre-checked.
                If Not dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "Add" Then
                    CheckPreviousItemsReference(dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, objProgressDlg)
                End If
                objProgressDlg.ShowDialog()
                If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The chosen value is stored with a trailing CRLF, the same format the
                    ' compared cells use. CommitEdit pushes the new value out of edit mode.
                    dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = objProgressDlg.ServerListBox.CheckedItems.Item(0).ToString() & vbCrLf
                    dgServerSelByreports.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            ElseIf (dgServerSelByreports.Columns(e.ColumnIndex).Name = "Compserver") Then

                Dim compservers As New Dictionary(Of String, String)
                GetServersForSelectedReport(dgServerSelByreports.Rows(e.RowIndex).Cells("ReportName").Value, compservers)
                ' Compared mode shows the bulk Select All and Clear All buttons, since any number
                ' of items may be kept.
                objProgressDlg.IsReference = False
                objProgressDlg.AddNodesFromdictionary(compservers)
                objProgressDlg.SelectAllButton.Visible = True
                objProgressDlg.ClearAllButton.Visible = True
                objProgressDlg.Text = "Select compared server(s)"
                If Not dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "Add" Then
                    Dim tmplist As List(Of String) = New List(Of String)
                    Dim tmpista As String = String.Empty
                    tmpista = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                    ' Stored lists end in CRLF, so splitting "SRV1\r\nSRV2\r\n" gives
                    ' {"SRV1","SRV2",""}. The empty check drops the last piece and pre-checks two
                    ' items.
                    Dim tmpitems() As String = Split(tmpista, vbCrLf)
                    Dim i As Integer
                    For i = 0 To tmpitems.Length - 1
                        If tmpitems(i) <> "" Then
                            tmplist.Add(tmpitems(i))
                        End If
                    Next
                    CheckPreviousItems_Compared(tmplist, objProgressDlg)
                End If
                objProgressDlg.ShowDialog()
                If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim tmpstr As StringBuilder = New StringBuilder()
                    ' The cell is cleared and then rebuilt by appending each checked item plus
                    ' CRLF. Checking A and B yields "A\r\nB\r\n"; checking nothing leaves it
                    ' empty.
                    dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                    For Each item As String In objProgressDlg.ServerListBox.CheckedItems
                        dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value & item & vbCrLf
                    Next
                End If
            ElseIf (dgServerSelByreports.Columns(e.ColumnIndex).Name = "Refdomain") Then
                Dim domainlist As List(Of String) = New List(Of String)
                ' Domain candidates come as a plain list, so the dialog is filled through AddNodes
                ' rather than AddNodesFromdictionary.
                GetDomians_ForSelectedReport(dgServerSelByreports.Rows(e.RowIndex).Cells("ReportName").Value, domainlist)
                objProgressDlg.IsReference = True
                objProgressDlg.AddNodes(domainlist)
                objProgressDlg.SelectAllButton.Visible = False
                objProgressDlg.ClearAllButton.Visible = False
                objProgressDlg.Text = "Select reference domain"
                ' For this column a blank cell, not "Add", means there is no earlier choice.
                If Not dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "" Then
                    CheckPreviousItemsReference(dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, objProgressDlg)
                End If
                objProgressDlg.ShowDialog()
                If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = objProgressDlg.ServerListBox.CheckedItems.Item(0).ToString() & vbCrLf
                    dgServerSelByreports.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            ElseIf (dgServerSelByreports.Columns(e.ColumnIndex).Name = "Compdomain") Then

                ' Mirrors the compared-server branch, using the report's domains as candidates.
                Dim domainlist As List(Of String) = New List(Of String)
                GetDomians_ForSelectedReport(dgServerSelByreports.Rows(e.RowIndex).Cells("ReportName").Value, domainlist)
                objProgressDlg.IsReference = False
                objProgressDlg.AddNodes(domainlist)
                objProgressDlg.SelectAllButton.Visible = True
                objProgressDlg.ClearAllButton.Visible = True
                objProgressDlg.Text = "Select compared domain(s)"
                If Not dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "Add" Then
                    Dim tmplist As List(Of String) = New List(Of String)
                    Dim tmpista As String = String.Empty
                    tmpista = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                    Dim tmpitems() As String = Split(tmpista, vbCrLf)
                    Dim i As Integer
                    For i = 0 To tmpitems.Length - 1
                        If tmpitems(i) <> "" Then
                            tmplist.Add(tmpitems(i))
                        End If
                    Next
                    CheckPreviousItems_Compared(tmplist, objProgressDlg)
                End If
                objProgressDlg.ShowDialog()
                If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim tmpstr As StringBuilder = New StringBuilder()
                    dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                    For Each item As String In objProgressDlg.ServerListBox.CheckedItems
                        dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value & item & vbCrLf
                    Next
                End If
            End If
        End If
        ' Runs after every click, on any column. Both rebuild methods are called, but each does
        ' work only when the report-type combo matches its own type.
        trvSerSettingsByreports.Nodes.Clear()
        UpdateTreeview()
        UpdateTreeview_Domains()
    End Sub

    ''' <summary>
    ''' Handles clicks on the "Add ..." button columns. The value being edited sits in the column
    ''' just left of the button (ColumnIndex - 1), so each button column must stay directly right of
    ''' its value column. Here a blank value cell, not "Add", means there is no earlier choice.
    ''' </summary>
    Private Sub HandleAddCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgServerSelByreports.CellContentClick

        If e.RowIndex >= 0 Then

            If (dgServerSelByreports.Columns(e.ColumnIndex).Name = "Add reference Server") Then
                Dim refservers As New Dictionary(Of String, String)
                GetServersForSelectedReport(dgServerSelByreports.Rows(e.RowIndex).Cells("ReportName").Value, refservers)
                objProgressDlg.IsReference = True
                objProgressDlg.AddNodesFromdictionary(refservers)
                objProgressDlg.SelectAllButton.Visible = False
                objProgressDlg.ClearAllButton.Visible = False
                objProgressDlg.Text = "Select reference server"
                ' Reads the neighbouring value cell, not the clicked button cell, to find the
                ' earlier choice.
                If Not dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = "" Then
                    CheckPreviousItemsReference(dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value, objProgressDlg)
                End If
                objProgressDlg.ShowDialog()
                If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' Writes the first checked item into the value cell to the left, in the same
                    ' CRLF-terminated form used by HandleCellClick.
                    dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = objProgressDlg.ServerListBox.CheckedItems.Item(0).ToString() & vbCrLf
                    dgServerSelByreports.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            ElseIf (dgServerSelByreports.Columns(e.ColumnIndex).Name = "Add compared Servers") Then

                Dim compservers As New Dictionary(Of String, String)
                GetServersForSelectedReport(dgServerSelByreports.Rows(e.RowIndex).Cells("ReportName").Value, compservers)
                objProgressDlg.IsReference = False
                objProgressDlg.AddNodesFromdictionary(compservers)
                objProgressDlg.SelectAllButton.Visible = True
                objProgressDlg.ClearAllButton.Visible = True
                objProgressDlg.Text = "Select compared server(s)"
                ' The earlier CRLF-separated list in the left-hand cell is split and its non-empty
                ' entries are pre-checked, as in HandleCellClick.
                If Not dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = "" Then
                    Dim tmplist As List(Of String) = New List(Of String)
                    Dim tmpista As String = String.Empty
                    tmpista = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value
                    Dim tmpitems() As String = Split(tmpista, vbCrLf)
                    Dim i As Integer
                    For i = 0 To tmpitems.Length - 1
                        If tmpitems(i) <> "" Then
                            tmplist.Add(tmpitems(i))
                        End If
                    Next
                    CheckPreviousItems_Compared(tmplist, objProgressDlg)
                End If
                objProgressDlg.ShowDialog()
                If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim tmpstr As StringBuilder = New StringBuilder()
                    ' Clears the left-hand value cell, then appends each checked item with CRLF.
                    dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = ""
                    For Each item As String In objProgressDlg.ServerListBox.CheckedItems
                        dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value & item & vbCrLf
                    Next
                End If
            ElseIf (dgServerSelByreports.Columns(e.ColumnIndex).Name = "Add reference domain") Then
                ' Domain variant: candidates are a list, loaded with AddNodes.
                Dim domainlist As List(Of String) = New List(Of String)
                GetDomians_ForSelectedReport(dgServerSelByreports.Rows(e.RowIndex).Cells("ReportName").Value, domainlist)
                objProgressDlg.IsReference = True
                objProgressDlg.AddNodes(domainlist)
                objProgressDlg.SelectAllButton.Visible = False
                objProgressDlg.ClearAllButton.Visible = False
                objProgressDlg.Text = "Select reference domain"
                If Not dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = "" Then
                    CheckPreviousItemsReference(dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value, objProgressDlg)
                End If
                objProgressDlg.ShowDialog()
                If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = objProgressDlg.ServerListBox.CheckedItems.Item(0).ToString() & vbCrLf
                    dgServerSelByreports.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            ElseIf (dgServerSelByreports.Columns(e.ColumnIndex).Name = "Add compared domain(s)") Then

                ' Multi-select domain variant: its parse and rebuild steps match the
                ' compared-server branch, applied to the left-hand cell.
                Dim domainlist As List(Of String) = New List(Of String)
                GetDomians_ForSelectedReport(dgServerSelByreports.Rows(e.RowIndex).Cells("ReportName").Value, domainlist)
                objProgressDlg.IsReference = False
                objProgressDlg.AddNodes(domainlist)
                objProgressDlg.SelectAllButton.Visible = True
                objProgressDlg.ClearAllButton.Visible = True
                objProgressDlg.Text = "Select compared domain(s)"
                If Not dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = "" Then
                    Dim tmplist As List(Of String) = New List(Of String)
                    Dim tmpista As String = String.Empty
                    tmpista = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value
                    Dim tmpitems() As String = Split(tmpista, vbCrLf)
                    Dim i As Integer
                    For i = 0 To tmpitems.Length - 1
                        If tmpitems(i) <> "" Then
                            tmplist.Add(tmpitems(i))
                        End If
                    Next
                    CheckPreviousItems_Compared(tmplist, objProgressDlg)
                End If
                objProgressDlg.ShowDialog()
                If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim tmpstr As StringBuilder = New StringBuilder()
                    dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = ""
                    For Each item As String In objProgressDlg.ServerListBox.CheckedItems
                        dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value & item & vbCrLf
                    Next
                End If

            End If
        End If
        ' Rebuilds the tree for the same reasons as at the end of HandleCellClick.
        trvSerSettingsByreports.Nodes.Clear()
        UpdateTreeview()
        UpdateTreeview_Domains()
    End Sub

    ''' <summary>
    ''' For server reports, shows the tree panel and adds one report branch per grid row. Any
    ''' exception, for example from selecting Nodes(0), is caught and ignored, leaving the tree as
    ''' far as it was built.
    ''' </summary>
    Public Function UpdateTreeview() As Boolean
        Try
            If (CboRepSelByreports.SelectedItem = "Server reports") Then
                Me.ArchiveSplitContainer.Panel2Collapsed = False
                Dim row As DataGridViewRow
                For Each row In dgServerSelByreports.Rows

                    Dim compservers As List(Of String) = New List(Of String)
                    ' Compared servers are stored one per CRLF-terminated line. Entries that are
                    ' Nothing or empty are skipped, so the trailing CRLF adds no blank node.
                    Dim tmpitems() As String = Split(row.Cells("Compserver").Value, vbCrLf)
                    Dim i As Integer
                    For i = 0 To tmpitems.Length - 1
                        If Not tmpitems(i) Is Nothing Then
                            If Not tmpitems(i) = "" Then
                                compservers.Add(tmpitems(i))
                            End If
                        End If

                    Next

                    ' The reference cell is passed whole; AddNodes trims its trailing CRLF.
                    AddNodes(Me.trvSerSettingsByreports, row.Cells("Refserver").Value, compservers, row.Cells("ReportName").Value)

                Next
                Me.trvSerSettingsByreports.ExpandAll()
                ' Selects the first report branch after the tree has been fully expanded.
                Me.trvSerSettingsByreports.SelectedNode = Me.trvSerSettingsByreports.Nodes(0)
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Domain counterpart of UpdateTreeview, building the same tree from the Refdomain and
    ''' Compdomain columns. Because AddNodes is shared, the child labels still read "Reference
    ''' Server" and "Compared Server".
    ''' </summary>
    Public Function UpdateTreeview_Domains() As Boolean
        Try
            If (CboRepSelByreports.SelectedItem = "Domain reports") Then
                Me.ArchiveSplitContainer.Panel2Collapsed = False
                Dim row As DataGridViewRow
                For Each row In dgServerSelByreports.Rows

                    Dim compdomains As List(Of String) = New List(Of String)
                    ' Same CRLF split and empty-entry filter as for compared servers.
                    Dim tmpitems() As String = Split(row.Cells("Compdomain").Value, vbCrLf)
                    Dim i As Integer
                    For i = 0 To tmpitems.Length - 1
                        If Not tmpitems(i) Is Nothing Then
                            If Not tmpitems(i) = "" Then
                                compdomains.Add(tmpitems(i))
                            End If
                        End If

                    Next

                    AddNodes(Me.trvSerSettingsByreports, row.Cells("Refdomain").Value, compdomains, row.Cells("ReportName").Value)

                Next
                Me.trvSerSettingsByreports.ExpandAll()
                Me.trvSerSettingsByreports.SelectedNode = Me.trvSerSettingsByreports.Nodes(0)
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds one three-level branch: a root keyed and labelled by the report name, two fixed
    ''' children keyed "Reference Server" and "Compared Server", the reference under the first and
    ''' each compared item under the second. Lookups by key return the first matching node, so a
    ''' second row with the same report name adds a root but puts its children under the first one.
    ''' </summary>
    Public Sub AddNodes(ByVal trref As TreeView, ByVal rootserver As String, ByVal items As List(Of String), ByVal reportname As String)
        Try
            trref.Nodes.Add(reportname, reportname)
            trref.Nodes(reportname).Nodes.Add("Reference Server", "Reference Server")
            trref.Nodes(reportname).Nodes.Add("Compared Server", "Compared Server")
            ' A reference cell such as "SRV1\r\n" becomes node text "SRV1". A blank reference
            ' still adds an empty node, so every branch has the same shape.
            If Not rootserver = "" Then
                trref.Nodes(reportname).Nodes("Reference Server").Nodes.Add(rootserver.Trim())
            Else
                trref.Nodes(reportname).Nodes("Reference Server").Nodes.Add(rootserver)
            End If
            For Each item As String In items
                trref.Nodes(reportname).Nodes("Compared Server").Nodes.Add(item)
            Next
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Update selected result"

    ''' <summary>
    ''' Raised by the selection dialog's apply-to-reports button while it is still shown modally.
    ''' </summary>
    Private Sub OnApplyToAllClicked() Handles objProgressDlg.OnApplytoreportsClicked
        ApplyToall()
    End Sub

    ''' <summary>
    ''' Copies the dialog's checked items into a list without duplicates and sends them to the
    ''' reference or compared routine, based on the IsReference flag set when the dialog was opened.
    ''' With nothing checked it only shows a message and the dialog stays open. Exceptions are
    ''' swallowed.
    ''' </summary>
    Public Sub ApplyToall()
        Dim selectedlist As List(Of String) = New List(Of String)
        Try
            Dim tmplist As CheckedListBox.CheckedItemCollection = objProgressDlg.ServerListBox.CheckedItems
            If tmplist.Count > 0 Then
                If objProgressDlg.IsReference = True Then
                    For Each item As String In tmplist
                        If Not selectedlist.Contains(item) Then
                            selectedlist.Add(item)
                        End If
                    Next
                    ApplyCommonItem_Reference(selectedlist)
                ElseIf objProgressDlg.IsReference = False Then
                    For Each item As String In tmplist
                        If Not selectedlist.Contains(item) Then
                            selectedlist.Add(item)
                        End If
                    Next

                    ApplyCommonItem_Compared(selectedlist)
                End If
            Else
                MessageBox.Show("Please select a item for applying", "Applytoall", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' This procedure will apply common item to the datagridview
    ''' </summary>
    ''' <param name="itemlist"></param>
    ''' <remarks></remarks>
    Public Sub ApplyCommonItem_Reference(ByVal itemlist As List(Of String))


        ' Closing here ends the modal ShowDialog wait in the click handler once this event
        ' returns, so that handler then rebuilds the tree from the rows changed below. Both shared
        ' lists are reset so results from an earlier run do not carry over.
        objProgressDlg.Close()
        ReportsWithUnapplicableServers.Clear()
        UnapplicableServers.Clear()
        Dim affectedrows As Integer = 0
        Dim i As Integer
        ' affectedrows stays 0, so every grid row is visited.
        For i = affectedrows To dgServerSelByreports.Rows.Count - 1
            Dim tmplist As New List(Of String)
            Dim tmpservers As New Dictionary(Of String, String)
            Dim existitem As String = String.Empty
            If (CboRepSelByreports.SelectedItem = "Domain reports") Then
                GetDomians_ForSelectedReport(Me.dgServerSelByreports.Rows(i).Cells("ReportName").Value, tmplist)
                ' Only the first selected item is applied, and the match ignores case through
                ' ToUpper on both sides.
                existitem = itemlist.Item(0).ToString()
                For Each item As String In tmplist
                    Dim tmp1 As String = String.Empty
                    existitem = existitem.ToUpper()
                    tmp1 = item.ToUpper()
                    ' Example: picking "srv1" for a report with domains {"SRV2","SRV1"} adds SRV2
                    ' to UnapplicableServers, then matches SRV1, sets the cell and stops. Then 1 ≠
                    ' 2, so the report is not listed. With {"SRV2","SRV3"}, both miss, 2 = 2, and
                    ' the report is listed.
                    If String.Equals(existitem, tmp1) Then
                        ' Writes the item as the user chose it, keeping its case and adding no
                        ' CRLF. AddNodes' Trim makes this display the same as handler-written
                        ' values.
                        dgServerSelByreports.Rows(i).Cells("Refdomain").Value = itemlist.Item(0).ToString()
                        Exit For
                    Else
                        ' Misses are de-duplicated, so a candidate list holding the same name
                        ' twice without a match gives a count below tmplist.Count, and that report
                        ' is not listed.
                        If Not UnapplicableServers.Contains(item) Then
                            UnapplicableServers.Add(item)
                        End If
                    End If
                Next
                ' A report with no candidates at all is never listed, because both counts must be
                ' above zero.
                If UnapplicableServers.Count > 0 And tmplist.Count > 0 Then
                    If UnapplicableServers.Count = tmplist.Count Then
                        If Not ReportsWithUnapplicableServers.Contains(dgServerSelByreports.Rows(i).Cells("ReportName").Value) Then
                            ReportsWithUnapplicableServers.Add(dgServerSelByreports.Rows(i).Cells("ReportName").Value)
                        End If
                    End If
                End If
                ' Cleared per row so the count comparison above only ever covers the current
                ' report.
                UnapplicableServers.Clear()
            Else
                ' Server candidates come as a dictionary, and the choice is matched against its
                ' values, not its keys.
                GetServersForSelectedReport(Me.dgServerSelByreports.Rows(i).Cells("ReportName").Value, tmpservers)
                existitem = itemlist.Item(0).ToString()
                For Each item As String In tmpservers.Values
                    Dim tmp1 As String = String.Empty
                    existitem = existitem.ToUpper()
                    tmp1 = item.ToUpper()
                    If String.Equals(existitem, tmp1) Then
                        ' Writes the reference server in its original case, without the CRLF that
                        ' the click handlers append.
                        Me.dgServerSelByreports.Rows(i).Cells("Refserver").Value = itemlist.Item(0).ToString()
                        Exit For
                    Else
                        If Not UnapplicableServers.Contains(item) Then
                            UnapplicableServers.Add(item)
                        End If
                    End If
                Next
                ' A report is flagged only when every one of its servers missed the chosen one.
                If UnapplicableServers.Count > 0 And tmpservers.Count > 0 Then
                    If UnapplicableServers.Count = tmpservers.Count Then
                        If Not ReportsWithUnapplicableServers.Contains(dgServerSelByreports.Rows(i).Cells("ReportName").Value) Then
                            ReportsWithUnapplicableServers.Add(dgServerSelByreports.Rows(i).Cells("ReportName").Value)
                        End If
                    End If
                End If
                UnapplicableServers.Clear()
            End If
        Next
        ' Shows the reports that could not take the chosen reference; nothing appears when the
        ' list is empty.
        DisplayNotApplicableReports(ReportsWithUnapplicableServers)
    End Sub


    ''' <summary>
    ''' Lists the given report names in a modal ValidationDialog with its Cancel button hidden, so
    ''' the user can only acknowledge it. An empty list shows nothing. Any exception is swallowed.
    ''' </summary>
    Public Sub DisplayNotApplicableReports(ByVal reportlist As List(Of String))
        Try
            If reportlist.Count > 0 Then
                Dim validationdlg As New ValidationDialog
                validationdlg.MessageLabel.Text = "The following reports does not have any data for the selected server.Please select valid reference server for the report(s)."
                validationdlg.Text = "Report list"
                validationdlg.ReportListView.Items.Clear()
                validationdlg.cmdCancel.Visible = False
                For Each item As String In reportlist
                    validationdlg.ReportListView.Items.Add(item)
                Next
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' explicitly once the user dismisses it.
                validationdlg.ShowDialog()
                validationdlg.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub


#End Region

End Class
End Namespace
