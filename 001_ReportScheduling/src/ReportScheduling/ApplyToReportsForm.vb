' Lets the user pick entries taken from the nodes of a caller-supplied source tree, then rebuilds
' a second tree from the checked picks. On first activation the checked list is filled from
' gSourceTree and pre-checked by matching text against the current gApplyToReportsTree. Each list
' entry's item data indexes mListedNodes, which is how OK recovers each node's Name as a key. Both
' tree fields must be set before the form is shown.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Namespace ReportScheduling
Friend Class ApplyToReportsForm
    Inherits System.Windows.Forms.Form

    Public gSourceTree As Object
    Public gApplyToReportsTree As Object
    ''' <summary>
    ''' False on Load and True after the first Activated, so the list is built only once per load
    ''' even though Activated fires on every re-focus.
    ''' </summary>
    Private mblnLoadFlag As Boolean
    ''' <summary>
    ''' Kept parallel to the list: each entry's item data is its node's index here.
    ''' </summary>
    Private mListedNodes As New System.Collections.Generic.List(Of System.Windows.Forms.TreeNode)


    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClearAll.Click
        DatabaseHelper.SetSelected(lstReports, False)
        If lstReports.Items.Count > 0 Then lstReports.SelectedIndex = 0
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' The target tree is cleared even when nothing is checked, so OK with no checks leaves it
        ' empty.
        gApplyToReportsTree.Nodes.Clear()

        If lstReports.CheckedIndices.Count Then
            AddCheckedNodesToTree(gApplyToReportsTree)
        End If
        Me.Close()
    End Sub
    Private Sub AddCheckedNodesToTree(ByRef pTree As Object)
        Dim lstIndex As Short
        Dim strkey As String
        For lstIndex = 0 To lstReports.Items.Count - 1
            If lstReports.GetItemChecked(lstIndex) Then
                ' Item data holds the node's position in mListedNodes, stored by AddChildNodes.
                strkey = mListedNodes(GetItemData(lstReports, lstIndex)).Name
                pTree.Nodes.Add(strkey, lstReports.Items(lstIndex).ToString)
            End If
        Next
    End Sub
    Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectAll.Click
        DatabaseHelper.SetSelected(lstReports, True)
        If lstReports.Items.Count > 0 Then lstReports.SelectedIndex = 0
    End Sub

    Private Sub frmApplyTo_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If mblnLoadFlag Then Exit Sub
        mblnLoadFlag = True
        lstReports.Items.Clear()
        mListedNodes.Clear()

        ' When the first root has children, every root from Nodes(0) on has its children listed
        ' but not itself. For example, roots A(a1,a2) and B(b1) give a1, a2, b1. Otherwise
        ' Nodes(0) and its following siblings are listed.
        If gSourceTree.Nodes(0).GetNodeCount(False) > 0 Then
            Dim currentnode As System.Windows.Forms.TreeNode

            currentnode = gSourceTree.Nodes(0)
            Do Until currentnode Is Nothing
                AddChildNodes(currentnode.FirstNode)
                currentnode = currentnode.NextNode
            Loop

        Else
            AddChildNodes(gSourceTree.Nodes(0))
        End If
        MarkCheckMarks(gApplyToReportsTree)
    End Sub

    Private Sub frmApplyTo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        mblnLoadFlag = False
    End Sub
    Private Sub MarkCheckMarks(ByRef pTree As Object)
        Dim ind As Short
        Dim lstIndex As Short
        For ind = 0 To pTree.Nodes.Count - 1
            For lstIndex = 0 To lstReports.Items.Count - 1
                ' Matching is by text, so where list texts repeat, only the first matching entry
                ' is checked.
                If pTree.Nodes(ind).Text = lstReports.Items(lstIndex).ToString Then
                    lstReports.SetItemChecked(lstIndex, True)
                    Exit For
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Lists pnode and its following siblings, not their descendants. Nothing adds no entries.
    ''' </summary>
    Private Sub AddChildNodes(ByVal pnode As Object)
        Dim nodex As System.Windows.Forms.TreeNode
        Dim lstindex As Integer
        nodex = pnode
        Do Until nodex Is Nothing

            lstindex = lstReports.Items.Add(nodex.Text)
            ' Count is read before Add, so it equals the node's upcoming index.
            SetItemData(lstReports, lstindex, mListedNodes.Count)
            mListedNodes.Add(nodex)
            nodex = nodex.NextNode
        Loop
    End Sub
End Class
End Namespace
