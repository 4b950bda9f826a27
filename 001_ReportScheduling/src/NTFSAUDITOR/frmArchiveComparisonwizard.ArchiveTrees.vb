' Builds and drives the tree and list views of the archive comparison wizard. Archive names and
' export dates are read from tblArchiveHistory in the Archive.src database through ADODB objects
' created with CreateObject, so their members are resolved at run time. Tree nodes are keyed as a
' prefix plus their text: "ArchiveNamesRootNode" for the root, "ArchiveNamesSubNodes" for archive
' or category nodes and "ArchiveNamesSubNodes1" for report nodes. The loaders and the check and
' collect helpers must agree on these keys, because every later lookup finds nodes by them.
' Methods that touch the database or the trees catch exceptions and log them or show a message box
' instead of rethrowing.
Imports System.IO
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Guard for the compared-archives step. It returns True only when at least one item in
    ''' lstvArchiveNameCompSelByArchives is checked; otherwise it tells the user. If the check
    ''' itself throws, the error is logged and bRV stays False, so the step counts as invalid.
    ''' </summary>
    Private Function ValidateComparedArchives() As Boolean
        Dim bRV As Boolean = False
        Try
            If lstvArchiveNameCompSelByArchives.CheckedItems.Count <= 0 Then
                bRV = False
                MessageBox.Show("Please select atleast one compared archive for comparison", "Archive Comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                bRV = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateComparedStepForArchives")
        Finally
        End Try
        Return bRV
    End Function

    ''' <summary>
    ''' The next step depends on the category held in DatabaseHelper, not on this form, so the step
    ''' order for each category lives in TogglePanelForSteps.
    ''' </summary>
    Private Sub OnNextClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        TogglePanelForSteps(DatabaseHelper.SelectedCategory)
    End Sub

    ''' <summary>
    ''' Mirror of OnNextClick: TogglePanelForStepsBackWard picks the previous panel for the same
    ''' category.
    ''' </summary>
    Private Sub OnBackClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBack.Click
        TogglePanelForStepsBackWard(DatabaseHelper.SelectedCategory)
    End Sub

    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'default selected form
        LoadItemWithProgress("Start")
    End Sub

    Private Sub OnCloseRequested(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        GetCloseConfirmation()
    End Sub

    ''' <summary>
    ''' Only a Yes answer cleans up the settings file through DatabaseHelper and then closes the
    ''' form. A No answer leaves the wizard and its settings untouched.
    ''' </summary>
    Public Sub GetCloseConfirmation()
        Dim dRes As DialogResult

        Try
            dRes = MessageBox.Show("Do you want to cancel the Comparison Process", "Archive comparison", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            If dRes = Windows.Forms.DialogResult.Yes Then
                DatabaseHelper.CleanupSettingsFile()
                Me.Close()
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetCloseConfirmation")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a two-level tree with one root and one child per archive name. A Nothing list leaves
    ''' the tree empty, while an empty list gives a root with no children. The click handler uses
    ''' the root key to ignore clicks on the heading.
    ''' </summary>
    Private Sub LoadArchiveNamesTree(ByVal grp1 As List(Of String), ByVal sSourcetext As String, ByVal reftreeview As TreeView)
        Dim strKey As String
        Try
            reftreeview.Nodes.Clear()
            If grp1 IsNot Nothing Then
                reftreeview.Nodes.Add("ArchiveNamesRootNode", sSourcetext)
                reftreeview.Nodes("ArchiveNamesRootNode").ImageKey = "root"
                reftreeview.Nodes("ArchiveNamesRootNode").SelectedImageKey = "root"
                For Each strKey In grp1
                    ' A lookup by key returns the first node with that key, so grp1 should hold
                    ' distinct names, as GetUniqueArchiveNames supplies.
                    reftreeview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" + strKey, strKey)
                    reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strKey).ImageKey = "subnode"
                    reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strKey).SelectedImageKey = "subnode"
                Next
            End If
            'expand the nodes
            reftreeview.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItems")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a three-level tree: a root, one child per non-empty grp1 entry, and under each child
    ''' every non-empty grp2 entry. For example, grp1 {"A","B"} and grp2 {"r1","r1","r2"} give
    ''' A→r1,r2 and B→r1,r2, because ContainsKey keeps a repeated grp2 name from being added twice
    ''' under the same parent.
    ''' </summary>
    Private Sub LoadCategoryTree(ByVal grp1 As List(Of String), ByVal grp2 As List(Of String), ByVal sSourcetext As String, ByVal reftreeview As TreeView)
        Dim strKey1 As String
        Dim strKey As String

        Try
            reftreeview.Nodes.Clear()
            ' The emptiness test is on grp2, the report names, so categories without any reports
            ' produce only the placeholder.
            If grp2.Count <> 0 Then
                'load the roots
                reftreeview.Nodes.Add("ArchiveNamesRootNode", sSourcetext)

                'load the sub nodes
                For Each strKey In grp1
                    If strKey <> "" Then
                        reftreeview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" + strKey, strKey)
                        For Each strKey1 In grp2
                            If Not String.IsNullOrEmpty(strKey1) Then
                                If Not reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strKey).Nodes.ContainsKey("ArchiveNamesSubNodes1" + strKey1) Then
                                    reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strKey).Nodes.Add("ArchiveNamesSubNodes1" + strKey1, strKey1)
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                ' The placeholder reuses the root key, so CheckallNodes and GetCheckedReports
                ' still find a root and simply loop over zero children.
                reftreeview.Nodes.Add("ArchiveNamesRootNode", "There are no reports available for the selected item")
            End If
            'expand the nodes
            reftreeview.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItemsbyCategory")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same pairing as LoadCategoryTree but without a root: each non-empty grp1 entry becomes a
    ''' top-level node keyed by prefix plus text, with every non-empty grp2 entry beneath it.
    ''' CheckChildNodes_ReportSelection relies on this flat layout.
    ''' </summary>
    Private Sub LoadReportsTree(ByVal grp1 As List(Of String), ByVal grp2 As List(Of String), ByVal reftreeview As TreeView)
        Dim strKey As String
        Dim strSubKey As String

        Try
            reftreeview.Nodes.Clear()
            If grp2.Count <> 0 Then
                'load the roots 
                For Each strKey In grp1
                    If Not String.IsNullOrEmpty(strKey) Then
                        reftreeview.Nodes.Add("ArchiveNamesSubNodes" + strKey, strKey)
                        'load the subnodes
                        For Each strSubKey In grp2
                            If Not String.IsNullOrEmpty(strSubKey) Then
                                reftreeview.Nodes("ArchiveNamesSubNodes" + strKey).Nodes.Add("ArchiveNamesSubNodes1" + strSubKey, strSubKey)
                            End If
                        Next
                    End If
                Next
            Else
                ' This placeholder is added by text alone, so unlike the one in LoadCategoryTree
                ' it has no key.
                reftreeview.Nodes.Add("There are no reports available for the selected item")
            End If

            'expand the nodes
            reftreeview.ExpandAll()
            ' Selects the first top-level node, which is the placeholder when grp2 was empty.
            If reftreeview.Nodes.Count > 0 Then
                reftreeview.SelectedNode = reftreeview.Nodes(0)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItemsbyCategory_ForReports")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Both lists are created fresh on each call, so GetArchiveReports fills empty lists and
    ''' nothing carries over from an earlier load.
    ''' </summary>
    Private Sub InitializeReportsTree(ByVal reftreeview As TreeView)
        Dim GrpReportNames1 As New List(Of String)
        Dim GrpReportNames2 As New List(Of String)
        Try
            GetArchiveReports(GrpReportNames1, GrpReportNames2)
            'load the treeview nodes

            LoadReportsTree(GrpReportNames1, GrpReportNames2, reftreeview)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InitializeForReports")
        End Try
    End Sub

    ''' <summary>
    ''' Failures here go to a message box rather than to the log, unlike most methods in this file.
    ''' </summary>
    Private Sub InitializeArchiveNamesTree(ByVal reftreeview As TreeView)
        Try
            Dim grp1 As New List(Of String)
            GetUniqueArchiveNames(grp1)
            'load the treeview nodes
            LoadArchiveNamesTree(grp1, "Archive names", reftreeview)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IntialIzeFunctions")
        End Try
    End Sub

    'populate the archive names into the grps
    Public Sub GetUniqueArchiveNames(ByRef grp As List(Of String))
        ' Fills grp with each archive name in tblArchiveHistory, clearing it first. Distinct in
        ' the query plus the Contains test keep the names unique. If the connection does not open,
        ' grp is left empty.
        Dim objConnection As Object = Nothing
        Dim objRs As Object = Nothing
        Dim sSQlstring As String = String.Empty
        Try
            objConnection = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.RecordSet")
            grp.Clear()
            'Open Connection
            If NTFSAuditorCommon.mGlob.OpenConnection(objConnection, mGlob.CurrentPath("Archive.src", True)) Then
                sSQlstring = "Select distinct [Archive Name] from [tblArchiveHistory]"
                If NTFSAuditorCommon.mGlob.OpenRecordSet(objRs, sSQlstring, objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                    Do While Not objRs.eof
                        If Not grp.Contains(objRs("Archive Name").Value) Then
                            grp.Add(objRs("Archive Name").Value)
                        End If
                        ' MoveNext runs on every pass, including skipped duplicates; without it
                        ' the loop would never reach EOF.
                        objRs.MoveNext()
                    Loop
                End If
                ' CloseRecordset runs only when the connection opened, while CloseConnection is
                ' called in either case.
                Call NTFSAuditorCommon.mGlob.CloseRecordset(objRs, True)
            End If
            Call NTFSAuditorCommon.mGlob.CloseConnection(objConnection)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetUniqueArchiveNames")
        Finally
            ' Clearing the locals only drops this method's references; the actual closing is done
            ' by the mGlob helpers above.
            If objConnection IsNot Nothing Then objConnection = Nothing
            If objRs IsNot Nothing Then objRs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' A click on any node except the root loads the export dates for that archive name. The root
    ''' is skipped because its text is the heading, not an archive name.
    ''' </summary>
    Private Sub OnArchiveNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvRefNameSelByArchives.NodeMouseClick
        Try
            If e.Node.Name <> "ArchiveNamesRootNode" Then
                LoadArchiveTimeDetailsByGroup(lstRefArchiveNameSelectionByArchives, e.Node.Text)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvRefNameSelByArchives.NodeMouseClick")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the list contents with one item per entry. The item text comes from
    ''' DatabaseHelper.GetArchiveFormatDetails and the entry itself becomes the image key that
    ''' SelectMatchingListItem compares.
    ''' </summary>
    Public Sub LoadValidArchivesForComparebyreports(ByVal displayarea As ListView, ByVal itemstoload As List(Of String))
        Try
            Dim str As String
            displayarea.Items.Clear()
            For Each str In itemstoload
                If Not displayarea.Items.ContainsKey(str) Then
                    displayarea.Items.Add(DatabaseHelper.GetArchiveFormatDetails(str), str)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadValidArchivesForComparebyreports")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the given list and trvReportlistRefSeleByArchives. For a non-empty KeyName, it then
    ''' lists the export dates and paths recorded for that archive. Unless an exception occurs, the
    ''' report tree ends with a single prompt node, even when KeyName is empty or no rows match.
    ''' </summary>
    Public Sub LoadArchiveTimeDetailsByGroup(ByVal DisplayArea As ListView, ByVal KeyName As String)
        Dim sSQLString As String = String.Empty
        Dim objConnection As Object = Nothing
        Dim objRs As Object = Nothing
        Try
            DisplayArea.Items.Clear()
            trvReportlistRefSeleByArchives.Nodes.Clear()
            If Not String.IsNullOrEmpty(KeyName) Then
                objConnection = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.RecordSet")
                'get dates for which archives are available
                sSQLString = "Select Distinct [Exported Date],[ExportPath] from [tblArchiveHistory] where [Archive Name]=" + NTFSAuditorCommon.mGlob.Quotes(KeyName)
                If NTFSAuditorCommon.mGlob.OpenConnection(objConnection, mGlob.CurrentPath("Archive.src", True)) Then
                    If NTFSAuditorCommon.mGlob.OpenRecordSet(objRs, sSQLString, objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then
                        Do While Not objRs.Eof
                            If Not DisplayArea.Items.ContainsKey(objRs("Exported Date").Value) Then
                                ' Each row shows the exported date and carries the export path as
                                ' its key and image key; SelectMatchingListItem matches rows on
                                ' that image key.
                                DisplayArea.Items.Add(objRs("ExportPath").Value, objRs("Exported Date").Value, objRs("ExportPath").Value)
                            End If
                            objRs.Movenext()
                        Loop
                    End If
                    Call NTFSAuditorCommon.mGlob.CloseRecordset(objRs, True)
                End If
                Call NTFSAuditorCommon.mGlob.CloseConnection(objConnection)
            End If
            trvReportlistRefSeleByArchives.Nodes.Add("Please select an item for viewing the list of reports")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadArchiveTimeDetailsByGroup")
        Finally
            If objConnection IsNot Nothing Then objConnection = Nothing
            If objRs IsNot Nothing Then objRs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets every archive node under the root, and every report node beneath each one, to state. On
    ''' a tree without the "ArchiveNamesRootNode" key, the lookup returns Nothing and the resulting
    ''' exception is shown in a message box.
    ''' </summary>
    Public Sub CheckallNodes(ByVal reftreeview As TreeView, ByVal state As Boolean)
        Dim objDirectorynode As TreeNode
        Dim objSubdirectorynode As TreeNode
        Try
            For Each objDirectorynode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes
                objDirectorynode.Checked = state
                ' The child collection is found again by key rather than through
                ' objDirectorynode.Nodes, so the node's text must still match the name it was
                ' keyed with.
                For Each objSubdirectorynode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + objDirectorynode.Text).Nodes
                    objSubdirectorynode.Checked = state
                Next
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CheckallNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Changes only the children of the archive node whose text equals parentnode.Text; the
    ''' parent's own check state is left to the caller.
    ''' </summary>
    Public Sub CheckChildNodes(ByVal reftreeview As TreeView, ByVal state As Boolean, ByVal parentnode As TreeNode)
        Dim objDirectorynode As TreeNode
        Dim objSubdirectorynode As TreeNode
        Try
            For Each objDirectorynode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes
                If objDirectorynode.Text = parentnode.Text Then
                    For Each objSubdirectorynode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + objDirectorynode.Text).Nodes
                        objSubdirectorynode.Checked = state
                    Next
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CheckChildNodes")
        End Try

    End Sub

    ''' <summary>
    ''' Same as CheckChildNodes but for the flat tree from LoadReportsTree, where archive nodes sit
    ''' at the top level with no root.
    ''' </summary>
    Public Sub CheckChildNodes_ReportSelection(ByVal reftreeview As TreeView, ByVal state As Boolean, ByVal parentnode As TreeNode)
        Dim objDirectorynode As TreeNode
        Dim objSubdirectorynode As TreeNode
        Try
            For Each objDirectorynode In reftreeview.Nodes
                If objDirectorynode.Text = parentnode.Text Then
                    For Each objSubdirectorynode In reftreeview.Nodes("ArchiveNamesSubNodes" + objDirectorynode.Text).Nodes
                        objSubdirectorynode.Checked = state
                    Next
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CheckChildNodes_ReportSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the text of each checked report node in a rooted tree to ItemAdded, skipping names
    ''' already present; ItemAdded is not cleared. For example, A→{r1 checked, r2} and B→{r1
    ''' checked, r3 checked} add r1 and r3 once each.
    ''' </summary>
    Private Sub GetCheckedReports(ByVal reftreeview As TreeView, ByRef ItemAdded As List(Of String))
        Dim objDirectorynode As TreeNode
        Dim objSubdirectorynode As TreeNode
        Try
            For Each objDirectorynode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes
                For Each objSubdirectorynode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + objDirectorynode.Text).Nodes
                    If objSubdirectorynode.Checked Then
                        If Not ItemAdded.Contains(objSubdirectorynode.Text) Then
                            ItemAdded.Add(objSubdirectorynode.Text)
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetreportsChecked")
        End Try
    End Sub

    ''' <summary>
    ''' Reduces file names to their distinct root categories, with RootItemsGrp cleared first. For
    ''' example, "C:\x\Alpha.rpt" is passed to GetRootCategory as "Alpha".
    ''' </summary>
    Private Sub GetRootCategories(ByVal grpFilenames As List(Of String), ByRef RootItemsGrp As List(Of String))
        Dim sRootitem As String
        Dim sFilenames As String
        Try
            RootItemsGrp.Clear()
            For Each sFilenames In grpFilenames
                ' Reset on each pass, so a call that leaves sRootitem unset adds an empty string
                ' instead of repeating the previous category.
                sRootitem = String.Empty
                'get the root directory of the item
                GetRootCategory(Path.GetFileNameWithoutExtension(sFilenames), sRootitem)
                If Not RootItemsGrp.Contains(sRootitem) Then
                    RootItemsGrp.Add(sRootitem)
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetItemsRoots")
        End Try
    End Sub

    ''' <summary>
    ''' Checks only the first item in ReferenceListview whose image key equals RefListItem's, then
    ''' selects RefListItem. Both list loaders above store their identifying value in the image key,
    ''' which is why matching uses it instead of the text. With no match nothing is checked, but
    ''' RefListItem is still selected.
    ''' </summary>
    Private Sub SelectMatchingListItem(ByVal ReferenceListview As ListView, ByVal RefListItem As ListViewItem)
        Dim newitem As ListViewItem
        Try
            For Each newitem In ReferenceListview.Items
                If newitem.ImageKey = RefListItem.ImageKey Then
                    newitem.Checked = True
                    Exit For
                End If
            Next
            RefListItem.Selected = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UncheckReferenceItem")
        End Try
    End Sub

End Class
End Namespace
