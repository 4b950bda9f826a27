' Handles the report-selection step of the archive comparison wizard. Changing the category combo
' resets the report tree and the grid. Checking tree nodes enables the Next button.
' LoadSelectedreportsinTreeview collects the checked report names and hands them to
' AddItemsToGridView, which keeps one grid row per report, adds reference and compared columns for
' the category, and fills blank cells with an "Add" placeholder. IsServerSelected_ForAllReports
' then checks that no placeholder remains. The archive helpers read report names from the archive
' database or the export settings XML and reduce them to root categories by cutting at the first
' hyphen.
Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.IO
Imports NTFSAuditorCommon
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32

Namespace NTFSAUDITOR
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form
#Region "--Event handlers--"
    ''' <summary>
    ''' The progress dialog is retitled and closed after the Select. An exception skips the close,
    ''' and Err.Number and Err.Description, which VB fills from the caught exception, are written to
    ''' the log.
    ''' </summary>
    Public Sub Prepare()
        Try
            _progressDialog.SetTitle("Loading...")
            _progressDialog.SetReportDescription("Initializing comparison wizard...")
            ' Only "Start" does any work. The other listed values, and any unmatched value, go
            ' straight on to closing the dialog.
            Select Case ItemToLoad
                Case "Start" : InitializeWizard()
                Case "LoadResults"
                Case "LoadComboresults"
                Case "Export"
            End Select
            _progressDialog.SetTitle("Closing...")
            _progressDialog.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
        End Try
    End Sub
#End Region
#Region "Helper functions"



    ''' <summary>
    ''' Each .csv file's base name is looked up as a report name, and its root name comes back
    ''' through the ByRef argument. The caller's list is appended to, not cleared, and each root
    ''' name is added only once. If the folder is missing, nothing is added.
    ''' </summary>
    Private Sub LoadCategoriesFromCsvFolder(ByVal reportfolderpath As String, ByVal ReportrootItems As List(Of String))
        Dim ReportName As String
        Dim Rootname As String
        Dim file As String
        Try

            If System.IO.Directory.Exists(reportfolderpath) Then
                For Each file In Directory.GetFiles(reportfolderpath, "*.csv")
                    ' Resetting per file stops the previous file's root name from carrying over
                    ' when the lookup leaves the argument unset.
                    Rootname = String.Empty
                    ReportName = Path.GetFileNameWithoutExtension(file)
                    Dim Rname As String = ""
                    ReportScheduling.DatabaseHelper.GetCategoryForReports(ReportName, Rname, Rootname)
                    If Not ReportrootItems.Contains(Rootname) Then
                        ReportrootItems.Add(Rootname)
                    End If
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetRootItemsForReports")
        End Try
    End Sub
#End Region
#Region " Get archives data"
    ''' <summary>
    ''' The two lists are filled the other way round from their names. ReportRootItems is cleared
    ''' and collects distinct report names for the selected category. ReportNames is not cleared and
    ''' collects their distinct prefixes, so "Permissions-Share" adds "Permissions" to it. The ADODB
    ''' objects are late-bound through CreateObject, which Option Strict Off allows.
    ''' </summary>
    Public Sub GetArchiveReports(ByRef ReportNames As List(Of String), ByRef ReportRootItems As List(Of String))
        Dim DBConn As Object = Nothing
        Dim RecordSet As Object = Nothing
        Dim sSQL As String = String.Empty
        Try
            ReportRootItems.Clear()
            DBConn = VB.CreateObject("ADODB.Connection")
            RecordSet = VB.CreateObject("ADODB.RecordSet")
            ' The recordset is opened and closed only when the connection opens. CloseConnection
            ' is called either way.
            If NTFSAuditorCommon.mGlob.OpenConnection(DBConn, mGlob.CurrentPath("Archive.src", True)) Then
                sSQL = "Select distinct  [ReportName] from [tblArchiveHistory] where [ReportCategory]=" & NTFSAuditorCommon.mGlob.Quotes(Me.CboRepSelByreports.SelectedItem.ToString)
                If NTFSAuditorCommon.mGlob.OpenRecordSet(RecordSet, sSQL, DBConn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    ' The cursor is forward-only and read-only, so the rows are read in a single
                    ' MoveNext pass.
                    Do While Not RecordSet.eof
                        If Not ReportRootItems.Contains(RecordSet("ReportName").Value) Then
                            ReportRootItems.Add(RecordSet("ReportName").Value)
                            Dim RootCategory As String = String.Empty
                            GetRootCategory(RecordSet("ReportName").Value, RootCategory)
                            If Not ReportNames.Contains(RootCategory) Then
                                ReportNames.Add(RootCategory)
                            End If
                        End If
                        RecordSet.MoveNext()
                    Loop
                End If
                NTFSAuditorCommon.mGlob.CloseRecordset(RecordSet, True)
            End If
            NTFSAuditorCommon.mGlob.CloseConnection(DBConn)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetArchiveReports")
        Finally
            ' This only drops the references. Closing is done by the mGlob helpers in the Try
            ' block.
            If DBConn IsNot Nothing Then
                DBConn = Nothing
            End If
            If RecordSet IsNot Nothing Then
                RecordSet = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Reads the export settings XML into a DataSet and filters its first table on ReportCategory
    ''' equal to the combo's text. It then collects the distinct values of column index 3, so that
    ''' column's position in the file matters. The list is cleared first, and errors are shown in a
    ''' message box.
    ''' </summary>
    Public Sub GetArchiveReports1(ByRef grp As List(Of String))
        Dim objClsTable As New DataSet("Test")
        Dim mydatarcd As DataRow
        Dim sSQL As String = String.Empty
        Try
            grp.Clear()
            objClsTable.ReadXml(mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            Dim r As DataRow() = objClsTable.Tables(0).Select("[ReportCategory]='" & Me.CboRepSelByreports.SelectedItem.ToString & "'")
            For Each mydatarcd In r
                Dim strArchiveNameID As String = String.Empty
                If Not grp.Contains(mydatarcd(3).ToString) Then
                    grp.Add(mydatarcd(3).ToString)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetArchivesName")
        End Try
    End Sub
    ''' <summary>
    ''' Clears grp, then maps each report name through GetRootCategory and keeps each prefix once.
    ''' For example, "A-x" and "A-y" both give "A".
    ''' </summary>
    Public Sub GetArchiveRootCategory(ByVal reportlist As List(Of String), ByRef grp As List(Of String))
        Dim strReportName As String
        Dim reportrootname As String
        Try
            grp.Clear()
            For Each strReportName In reportlist
                reportrootname = String.Empty
                GetRootCategory(strReportName, reportrootname)
                If Not grp.Contains(reportrootname) Then
                    grp.Add(reportrootname)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetArchivesName")
        End Try
    End Sub
    ''' <summary>
    ''' Split with a limit of 2 keeps only the text before the first hyphen, so
    ''' "Permissions-Share-Folder" gives "Permissions" and "Summary" gives "Summary". And does not
    ''' short-circuit, so Contains runs even for an empty name, which then takes the Else branch.
    ''' For a Nothing name, Contains throws; the message box is shown and Rootname is left as it
    ''' was.
    ''' </summary>
    Public Sub GetRootCategory(ByVal ReportName As String, ByRef Rootname As String)
        Try
            If Not ReportName = "" And ReportName.Contains("-") Then
                Dim items() As String = Split(ReportName, "-", 2)
                Rootname = items(0)
            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetRootCategory_For_StandardReports")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same first-hyphen split as GetRootCategory.
    ''' </summary>
    Public Sub GetRootCategory_ForDomainReports(ByVal ReportName As String, ByRef Rootname As String)
        Try
            If Not ReportName = "" And ReportName.Contains("-") Then
                Dim items() As String = Split(ReportName, "-", 2)
                Rootname = items(0)
            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetRootCategory_For_StandardReports")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same first-hyphen split as GetRootCategory.
    ''' </summary>
    Public Sub GetRootCategory_ForServerReports(ByVal ReportName As String, ByRef Rootname As String)
        Try
            If Not ReportName = "" And ReportName.Contains("-") Then
                Dim items() As String = Split(ReportName, "-", 2)
                Rootname = items(0)
            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetRootCategory_For_StandardReports")
        End Try
    End Sub
    ''' <summary>
    ''' Cuts at the first "(" rather than a hyphen, and keeps any space before it, so "FS01 (C)"
    ''' gives "FS01 " with a trailing space.
    ''' </summary>
    Public Sub GetKey_FromServerReports(ByVal ReportName As String, ByRef Rootname As String)
        Try
            If Not ReportName = "" And ReportName.Contains("(") Then
                Dim items() As String = Split(ReportName, "(", 2)
                Rootname = items(0)
            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetRootCategory_For_StandardReports")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Removing all columns as well as rows stops the columns of the previous category from
    ''' remaining. AddItemsToGridView recreates the columns for the new category.
    ''' </summary>
    Private Sub ResetReportGrid(sender As Object, e As EventArgs) Handles CboRepSelByreports.SelectedValueChanged
        InitializeReportsTree(trvRepSelByreports)
        dgServerSelByreports.Rows.Clear()
        dgServerSelByreports.Columns.Clear()
    End Sub

    ''' <summary>
    ''' Next is enabled only while a top-level node or one of its direct children is checked.
    ''' </summary>
    Private Sub OnTreeViewChanged(sender As Object, e As TreeViewEventArgs) Handles trvRepSelByreports.AfterCheck
        cmdNext.Enabled = HasCheckedNodes(trvRepSelByreports)
    End Sub
#Region "checkchildnodes based on checkedState"

    ''' <summary>
    ''' Only nodes whose Name is "ArchiveNamesSubNodes" plus their own text push their check state
    ''' down to their children. This is the same naming that LoadSelectedreportsinTreeview relies on
    ''' to find them.
    ''' </summary>
    Private Sub OnTreeNodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles trvRepSelByreports.NodeMouseClick
        If e.Node.Name = "ArchiveNamesSubNodes" & e.Node.Text Then
            IsUserInput = True
            If e.Node.Checked Then
                CheckChildNodes_ReportSelection(trvRepSelByreports, True, e.Node)
            ElseIf e.Node.Checked = False Then
                CheckChildNodes_ReportSelection(trvRepSelByreports, False, e.Node)
            End If
        End If
    End Sub

#End Region
#Region "Check whether any report is selected in treeview"
    ''' <summary>
    ''' Searches the top level and one level below, through HasCheckedSubnodes. Deeper nodes are not
    ''' examined. If an exception occurs, a message is shown and False is returned.
    ''' </summary>
    Private Function HasCheckedNodes(ByVal tv As TreeView) As Boolean
        HasCheckedNodes = False
        Dim blnnodeischeckedCAT As Boolean = False
        Dim Node As TreeNode
        Try
            For Each Node In tv.Nodes
                If Node.Checked Then
                    blnnodeischeckedCAT = True
                    Exit For
                End If
                If HasCheckedSubnodes(Node) Then
                    blnnodeischeckedCAT = True
                    Exit For
                End If
            Next
            HasCheckedNodes = blnnodeischeckedCAT
            Exit Function
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsNodeSelected")

        End Try
    End Function
    ''' <summary>
    ''' Looks only at direct children and stops at the first checked one.
    ''' </summary>
    Private Function HasCheckedSubnodes(ByVal Cnode As TreeNode) As Boolean
        HasCheckedSubnodes = False
        Dim blnnodeischecked As Boolean
        Dim Node As TreeNode
        Try
            For Each Node In Cnode.Nodes
                If Node.Checked Then
                    blnnodeischecked = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SearchSubnodes")
        End Try
        HasCheckedSubnodes = blnnodeischecked
    End Function
#End Region

    Private Sub CollapseRightPanel(sender As Object, e As EventArgs) Handles CloseToolStripButton.Click
        ArchiveSplitContainer.Panel2Collapsed = True
    End Sub
    ''' <summary>
    ''' Each top-level node is found again by the key "ArchiveNamesSubNodes" plus its text. If a
    ''' node is not named that way, the lookup gives Nothing, the access to Nodes throws, and the
    ''' error ends in the message box. The checked children's texts are collected once each into the
    ''' cleared list, and the grid is then synced to that list.
    ''' </summary>
    Public Sub LoadSelectedreportsinTreeview(ByVal trvReference As TreeView, ByRef selectedreports As List(Of String))
        Dim lvitm As TreeNode
        Dim reportitm As TreeNode
        Try
            selectedreports.Clear()
            For Each lvitm In trvReference.Nodes
                For Each reportitm In trvReference.Nodes("ArchiveNamesSubNodes" & lvitm.Text).Nodes
                    If reportitm.Checked Then
                        If Not selectedreports.Contains(reportitm.Text) Then
                            selectedreports.Add(reportitm.Text)
                        End If

                    End If
                Next
            Next
            AddItemsToGridView(selectedreports, dgServerSelByreports)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "LoadSelectedreportsinGridView")
        End Try
    End Sub

    ''' <summary>
    ''' Works on dgServerSelByreports directly. The ReportName column is created first because the
    ''' presence check and the removal step both read cells by that name. Rows are added for new
    ''' reports, rows no longer listed are removed, the category columns are inserted at positions 1
    ''' and 2, and then the blank cells get placeholders.
    ''' </summary>
    Public Sub AddItemsToGridView(ByVal itemlist As List(Of String), ByVal gridview As DataGridView)
        Dim itmValue As String

        Try

            If Not dgServerSelByreports.Columns.Contains("ReportName") Then
                dgServerSelByreports.Columns.Add("ReportName", "Report Name")
            End If

            ' With no checked reports nothing is added, and every row is removed.
            If itemlist.Count > 0 Then
                For Each itmValue In itemlist
                    Dim rowOk() As String = New String() {itmValue}

                    If Not isItemPresentInGridView(itmValue) Then
                        dgServerSelByreports.Rows.Add(rowOk)
                    End If
                    rowOk = Nothing
                Next
                RemoveUnwnatedReports_GridView(itemlist)
                ' SelectedItem is an Object. Under Option Strict Off, the = comparison is done at
                ' run time as a string comparison.
                If Me.CboRepSelByreports.SelectedItem = "Domain reports" Then
                    If Not dgServerSelByreports.Columns.Contains("Refdomain") Then
                        InsertTextColumn("Reference domain", "Refdomain", 1)
                    End If
                    If Not dgServerSelByreports.Columns.Contains("Compdomain") Then
                        InsertTextColumn("Compared domain(s)", "Compdomain", 2)
                    End If
                ElseIf Me.CboRepSelByreports.SelectedItem = "Server reports" Then
                    If Not dgServerSelByreports.Columns.Contains("Refserver") Then
                        InsertTextColumn("Reference Server", "Refserver", 1)
                    End If
                    If Not dgServerSelByreports.Columns.Contains("Compserver") Then
                        InsertTextColumn("Compared Servers", "Compserver", 2)
                    End If
                End If
                ' Cells in newly inserted columns hold Nothing, which VB's string comparison
                ' treats as equal to "". As a result, they receive the placeholder.
                FillEmptyCellsWithAdd()
            Else
                RemoveUnwnatedReports_GridView(itemlist)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AddItemsToGridView")
        End Try
    End Sub
    ''' <summary>
    ''' Scans the rows in order and stops at the first ReportName cell equal to the item. Any
    ''' exception is swallowed and leaves the result as False.
    ''' </summary>
    Public Function isItemPresentInGridView(ByVal item As String) As Boolean
        isItemPresentInGridView = False
        Dim bFound As Boolean = False
        Try
            Dim dgRow As DataGridViewRow
            For Each dgRow In dgServerSelByreports.Rows
                If dgRow.Cells("ReportName").Value = item Then
                    bFound = True
                    Exit For
                End If
            Next
        Catch
        End Try

        isItemPresentInGridView = bFound
    End Function
    ''' <summary>
    ''' Walks the rows from the last to the first, so removing a row does not shift the rows still
    ''' to be visited. A row is dropped when ISItemPresent_InList does not report its name as being
    ''' in the list. No return value is assigned, so the result is always False.
    ''' </summary>
    Public Function RemoveUnwnatedReports_GridView(ByVal itemlist As List(Of String)) As Boolean
        Dim dgrow As DataGridViewRow
        For rowIndex As Integer = dgServerSelByreports.Rows.Count - 1 To 0 Step -1
            dgrow = dgServerSelByreports.Rows(rowIndex)
            If Not ISItemPresent_InList(dgrow.Cells("ReportName").Value, itemlist) Then
                dgServerSelByreports.Rows.Remove(dgrow)
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns True unless some row still holds the placeholder in its reference or compared
    ''' column. A grid with no rows gives True. Any category other than "Domain reports" checks the
    ''' server columns. Exceptions are swallowed, and the value reached so far is returned.
    ''' </summary>
    Public Function IsServerSelected_ForAllReports() As Boolean
        Dim bool_input As Boolean = True
        Dim itmCount As Integer
        Try
            For itmCount = 0 To dgServerSelByreports.Rows.Count - 1
                If Me.CboRepSelByreports.SelectedItem = "Domain reports" Then
                    ' "Add" followed by vbNewLine must match the text FillEmptyCellsWithAdd writes
                    ' exactly, so the two must change together.
                    If Me.dgServerSelByreports.Rows(itmCount).Cells("Refdomain").Value = "Add" & vbNewLine Then
                        bool_input = False
                        Exit For
                    End If
                    If Me.dgServerSelByreports.Rows(itmCount).Cells("Compdomain").Value = "Add" & vbNewLine Then
                        bool_input = False
                        Exit For
                    End If
                Else
                    If Me.dgServerSelByreports.Rows(itmCount).Cells("Refserver").Value = "Add" & vbNewLine Then
                        bool_input = False
                        Exit For
                    End If
                    If Me.dgServerSelByreports.Rows(itmCount).Cells("Compserver").Value = "Add" & vbNewLine Then
                        bool_input = False
                        Exit For
                    End If
                End If
            Next

        Catch
        End Try
        IsServerSelected_ForAllReports = bool_input
    End Function
    ''' <summary>
    ''' Sets the ReportName column to 200 pixels wide. For the current category, any cell that
    ''' compares equal to "" in the two added columns gets the placeholder. In a category with
    ''' neither pair of columns, rows are left as they are.
    ''' </summary>
    Private Sub FillEmptyCellsWithAdd()
        dgServerSelByreports.Columns("ReportName").Width = 200
        For Each dgrow As DataGridViewRow In dgServerSelByreports.Rows
            If Me.CboRepSelByreports.SelectedItem = "Domain reports" Then
                If dgrow.Cells("Refdomain").Value = "" Then
                    dgrow.Cells("Refdomain").Value = "Add" & vbNewLine

                End If
                If dgrow.Cells("Compdomain").Value = "" Then

                    dgrow.Cells("Compdomain").Value = "Add" & vbNewLine
                End If
            ElseIf Me.CboRepSelByreports.SelectedItem = "Server reports" Then
                If dgrow.Cells("Refserver").Value = "" Then

                    dgrow.Cells("Refserver").Value = "Add" & vbNewLine
                End If
                If dgrow.Cells("Compserver").Value = "" Then
                    dgrow.Cells("Compserver").Value = "Add" & vbNewLine
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds a text column with the given header and name and inserts it at Index. Callers check
    ''' the column name beforehand. The Contains test here compares against the newly built column
    ''' instance.
    ''' </summary>
    Private Sub InsertTextColumn(ByVal HdrText As String, ByVal ColumnName As String, ByVal Index As Integer)
        Dim FolderspathColumn As DataGridViewTextBoxColumn
        FolderspathColumn = New DataGridViewTextBoxColumn()
        With FolderspathColumn
            .HeaderText = HdrText
            .Name = ColumnName
        End With
        If Not dgServerSelByreports.Columns.Contains(FolderspathColumn) Then
            dgServerSelByreports.Columns.Insert(Index, FolderspathColumn)
        End If
    End Sub
    ''' <summary>
    ''' Creates a link column that shows linktext in every cell and adds it at the end of the grid.
    ''' Its Name is the header text, so a second call with the same header gives two columns with
    ''' the same name.
    ''' </summary>
    Private Sub AddLinkColumn(ByVal HdrText As String, ByVal linktext As String)
        Dim ReportColumn As DataGridViewLinkColumn
        ReportColumn = New DataGridViewLinkColumn()
        With ReportColumn
            .HeaderText = HdrText
            .ActiveLinkColor = Color.White
            .LinkBehavior = LinkBehavior.NeverUnderline
            .LinkColor = Color.Blue
            .TrackVisitedState = True
            .UseColumnTextForLinkValue = True
            .Text = linktext
            .Name = HdrText
        End With
        dgServerSelByreports.Columns.Add(ReportColumn)
    End Sub
End Class
End Namespace
