' Shows the built-in reports as a tree, with categories as top-level nodes and report titles as
' their children, filled from NTFSAuditorManager.Reports through the shared GObj_DataHandler. On
' load it checks the database, fills and expands the tree, selects the first node and sets the
' caption. Selecting a node with no children enables Open. Opening builds a
' BuiltinReportSelectionInfo, shows a wizard chosen by whether the parent's key is "permissions",
' and opens a frmBuiltinReport as an MDI child only if the selection's IsDialogCancelled flag is
' False afterwards. A separate IComparer orders ListView items by the text of one subitem column.
Imports NTFSAuditorManager
Imports ReportScheduling

Namespace NTFSAUDITOR
    Public Class frmViewBuiltinReports
        Inherits System.Windows.Forms.Form

#Region "PROPERTIES"
        Private _BRSelectionInfoObject As BuiltinReportSelectionInfo
#End Region

#Region "Public Properties"
        Public Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
            Get
                Return _BRSelectionInfoObject
            End Get
            Set(ByVal Value As BuiltinReportSelectionInfo)
                _BRSelectionInfoObject = Value
            End Set
        End Property

#End Region

#Region "Private Routines"
        ''' <summary>
        ''' Adds one parent node per category, then one child per report title. The titles come from
        ''' the handler state set for that category.
        ''' </summary>
        Private Sub LoadBuiltinReports()
            Dim cnt, SCnt As Int16
            Dim tmpReportCategories() As String
            Dim objReports As New NTFSAuditorManager.Reports
            Dim tmpStr As String
            Dim tmpItem As TreeNode
            Dim tmpReportItems As Object
            Dim tmpReportTitle As String

            ' The Reports object uses the form's shared data handler, so it has to be set before
            ' any category or title is fetched.
            objReports.GObj_DataHandler = GObj_DataHandler
            tmpReportCategories = objReports.GetReportCategories
            For cnt = 0 To UBound(tmpReportCategories)
                ' The node key is the lowercased category name, which OpenButton_Click compares
                ' against "permissions". The image key keeps the name as given, so it has
                ' to match a key in ImgListTvw.
                tmpItem = tvwReportCategories.Nodes.Add(tmpReportCategories(cnt).ToLower, tmpReportCategories(cnt), tmpReportCategories(cnt), tmpReportCategories(cnt))
                ' GetReportTitles takes no category argument, so this shared GStr_Tab value picks
                ' the category. It has to be set before each call, or the titles would be added
                ' under the wrong parent.
                GObj_DataHandler.GStr_Tab = "Reports-" & tmpReportCategories(cnt)
                tmpReportItems = objReports.GetReportTitles
                For SCnt = 0 To UBound(tmpReportItems)
                    ' Each title item is split at its first semicolon: the part before it becomes
                    ' the node text and the part after it becomes the node key. For example,
                    ' "Summary;sum" gives text "Summary" and key "sum". An item must contain a
                    ' semicolon, because InStr returns 0 otherwise and the length given to Mid
                    ' would be -1.
                    tmpStr = Mid(tmpReportItems(SCnt), 1, InStr(tmpReportItems(SCnt), ";") - 1)
                    tmpReportTitle = Mid(tmpReportItems(SCnt), InStr(tmpReportItems(SCnt), ";") + 1)
                    ' The key part names the node, and OpenButton_Click later copies it into
                    ' ReportKey.
                    Dim tmpChildItem As TreeNode = tmpItem.Nodes.Add(tmpReportTitle, tmpStr, "Report", "Report")
                    ' The node's Tag holds the report description, looked up by the same key part.
                    tmpChildItem.Tag = objReports.GetReportDescription(tmpReportTitle)
                Next
            Next

            objReports = Nothing
            tmpReportItems = Nothing
            tmpReportCategories = Nothing
        End Sub

        ''' <summary>
        ''' While this form is active, the main form's tree-view menu item is unchecked and
        ''' disabled.
        ''' </summary>
        Private Sub frmViewBuiltinReports_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
            My.Forms.MainForm.MnuViewTree.Checked = False
            My.Forms.MainForm.MnuViewTree.Enabled = False
        End Sub

        ''' <summary>
        ''' Nodes(0) requires at least one category to be loaded. Setting SelectedNode raises
        ''' AfterSelect, which already runs ChangeButtonUI and ChangeCaption.
        ''' </summary>
        Private Sub frmViewBuiltinReports_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Cursor.Current = Cursors.WaitCursor

            'Check the Db connection if it is ok
            GObj_DataHandler.CheckDb("Reports")

            'Load all the builtin report item and identify the report categories
            LoadBuiltinReports()

            'Expand Report categorties
            tvwReportCategories.ExpandAll()

            'Select the first report by default
            tvwReportCategories.SelectedNode = tvwReportCategories.Nodes(0)
            ChangeCaption()

            Cursor.Current = Cursors.Default
        End Sub

        Private Sub ChangeCaption()
            Text = "Built-in Reports - " & tvwReportCategories.SelectedNode.Text
        End Sub

        ''' <summary>
        ''' Creates its own Reports instance, returns the description it gives for the report name,
        ''' and then drops the instance.
        ''' </summary>
        Private Function GetReportDescription(ByVal VStr_ReportName As String) As String
            Dim objReports As NTFSAuditorManager.Reports = Nothing
            Dim tmpStr As String = String.Empty

            objReports = New NTFSAuditorManager.Reports

            tmpStr = objReports.GetReportDescription(VStr_ReportName)
            objReports = Nothing

            Return tmpStr
        End Function

        Private Sub tvwReportCategories_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwReportCategories.AfterSelect
            ChangeButtonUI()
            ChangeCaption()
        End Sub

        Private Sub ChangeButtonUI()
            ' GetNodeCount(False) counts only direct children, so Open is enabled for report nodes
            ' and also for a category that has no reports. Because And does not short-circuit,
            ' both sides are evaluated.
            If Not tvwReportCategories.SelectedNode Is Nothing And tvwReportCategories.SelectedNode.GetNodeCount(False) = 0 Then
                OpenButton.Enabled = True
                OpenMenuItem.Enabled = True
            Else
                OpenButton.Enabled = False
                OpenMenuItem.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Sends a double-click through the Open handler, which returns at once for top-level
        ''' category nodes.
        ''' </summary>
        Private Sub tvwReportCategories_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwReportCategories.NodeMouseDoubleClick
            If Not tvwReportCategories.SelectedNode Is Nothing Then
                OpenButton_Click(OpenButton, New System.EventArgs)
            End If
        End Sub

        Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
            Me.Close()
        End Sub

        Private Sub OpenButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenButton.Click
            Dim tmpdlgWizard As Object
            Dim tmpDlgBuiltinReports As NTFSAUDITOR.frmBuiltinReport
            Dim tmpReportselectedInfo As BuiltinReportSelectionInfo


            tmpdlgWizard = Nothing
            tmpDlgBuiltinReports = Nothing

            ' Top-level nodes are categories, and only their children describe a report.
            If tvwReportCategories.SelectedNode.Parent Is Nothing Then
                Exit Sub
            Else
                tmpReportselectedInfo = New BuiltinReportSelectionInfo
                tmpReportselectedInfo.ReportName = tvwReportCategories.SelectedNode.Text
                tmpReportselectedInfo.ReportKey = tvwReportCategories.SelectedNode.Name
                tmpReportselectedInfo.ReportCategory = tvwReportCategories.SelectedNode.Parent.Text
                ' The flag starts as True, so the report window opens only if the wizard sets it
                ' to False.
                tmpReportselectedInfo.IsDialogCancelled = True

                ' The node Name is the lowercased category, so a category shown as "Permissions"
                ' takes this branch whatever its capitalisation.
                If tvwReportCategories.SelectedNode.Parent.Name = "permissions" Then
                    tmpReportselectedInfo.IspermissionReport = True
                    ' tmpdlgWizard is typed Object, so setting BRSelectionInfoObject and calling
                    ' ShowDialog are resolved at run time.
                    tmpdlgWizard = New NTFSAUDITOR.frmBRWizardForPermission
                    tmpdlgWizard.BRSelectionInfoObject = tmpReportselectedInfo
                    tmpdlgWizard.ShowDialog()
                    tmpdlgWizard.Dispose()
                    tmpdlgWizard = Nothing
                    If tmpReportselectedInfo.IsDialogCancelled = False Then
                        tmpDlgBuiltinReports = New NTFSAUDITOR.frmBuiltinReport
                        tmpDlgBuiltinReports.BRSelectionInfoObject = tmpReportselectedInfo
                        tmpDlgBuiltinReports.MdiParent = My.Forms.MainForm
                        tmpDlgBuiltinReports.Show()
                        tmpDlgBuiltinReports.Refresh()
                        tmpDlgBuiltinReports.BringToFront()
                        ' The report window is shown, repainted and brought to the front before
                        ' Collect(False) runs.
                        tmpDlgBuiltinReports.Collect(False)
                    End If
                Else
                    tmpReportselectedInfo.IspermissionReport = False
                    tmpdlgWizard = New NTFSAUDITOR.frmBRWizard
                    tmpdlgWizard.BRSelectionInfoObject = tmpReportselectedInfo
                    tmpdlgWizard.ShowDialog()
                    tmpdlgWizard = Nothing
                    If tmpReportselectedInfo.IsDialogCancelled = False Then
                        tmpDlgBuiltinReports = New NTFSAUDITOR.frmBuiltinReport
                        tmpDlgBuiltinReports.BRSelectionInfoObject = tmpReportselectedInfo
                        tmpDlgBuiltinReports.MdiParent = My.Forms.MainForm
                        tmpDlgBuiltinReports.Show()
                        tmpDlgBuiltinReports.Refresh()
                        tmpDlgBuiltinReports.BringToFront()
                        tmpDlgBuiltinReports.Collect(False)
                    End If
                End If
            End If
            tmpReportselectedInfo = Nothing
            tmpDlgBuiltinReports = Nothing
            tmpdlgWizard = Nothing
        End Sub

        Private Sub OpenMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenMenuItem.Click
            OpenButton_Click(OpenButton, New EventArgs())
        End Sub

        Private Sub CloseMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseMenuItem.Click
            Me.Close()
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Orders ListViewItems by String.Compare on the text of subitem col, reversing the result for
    ''' descending order.
    ''' </summary>
    Public Class ListViewItemComparer

        Implements System.Collections.IComparer

        Private col As Integer = 0
        Private SortType As System.Windows.Forms.SortOrder


        ''' <summary>
        ''' Sets col to 0 and leaves SortType at its default value, which is not Descending, so this
        ''' comparer sorts ascending.
        ''' </summary>
        Public Sub New()
            col = 0
        End Sub

        Public Sub New(ByVal column As Integer, ByVal SortType As System.Windows.Forms.SortOrder)
            col = column
            Me.SortType = SortType
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' Any order other than Descending, including None, takes the ascending branch.
            If SortType = SortOrder.Descending Then
                ' Negating the comparison reverses the order. For example, "a" against "b" gives a
                ' negative value ascending but a positive one here, so "b" sorts first.
                Return 0 - System.String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
            Else
                Return System.String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
            End If
        End Function

    End Class
End Namespace
