' Recursively walks the wizard's TreeView nodes and collects checked computer or server nodes into
' caller-supplied dictionaries keyed by node text. SearchSubNodes passes nodes to
' AddSelecetedPermisisonstoDictionary, which keeps only green-computer nodes.
' GetSelectedServersInTreeView scans a node's children and hands each one to
' GetSelectedServerinSubNodes for the deeper levels. Every method catches and logs its own
' exceptions, so entries added before a failure stay in the dictionary.
Imports NTFSAuditorCommon

Namespace NTFSAUDITOR
Partial Public Class frmBRWizard
    Inherits Form

    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim NodeText As String = String.Empty
        Dim SelectedImageKey As String = String.Empty
        Dim NodeParent As String = String.Empty
        Try
            SelectedImageKey = CurrentNode.SelectedImageKey

            ' Only nodes whose selected image is greencomputer, compared ignoring case, are
            ' collected; a root node maps to an empty parent name.
            If String.Equals("greencomputer", SelectedImageKey, StringComparison.InvariantCultureIgnoreCase) Then
                NodeText = CurrentNode.Text
                If Not CurrentNode.Parent Is Nothing Then
                    NodeParent = CurrentNode.Parent.Text
                End If
                ' The first entry wins, so a repeated node text keeps its original parent, and
                ' Dictionary.Add never sees a duplicate key.
                If Not SelectedComputers.ContainsKey(NodeText) Then
                    SelectedComputers.Add(NodeText, NodeParent)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Try
            Dim CurrentNode As TreeNode
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each CurrentNode In PresentNode.Nodes
                    If CurrentNode.Checked Then
                        AddSelecetedPermisisonstoDictionary(CurrentNode, SelectedComputers)
                    End If
                    ' The recursive call tests this child's Checked flag again, so the ContainsKey
                    ' check absorbs the second add attempt.
                    SearchSubNodes(CurrentNode, SelectedComputers)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "SearchSubNodes")
        End Try
    End Sub
    Public Sub GetSelectedServersInTreeView(ByRef tvwReference As TreeNode, ByRef varServer As Dictionary(Of String, String))
        Try
            Dim tvwSelectedChildItem As TreeNode
            If tvwReference.Nodes.Count > 0 Then
                For Each tvwSelectedChildItem In tvwReference.Nodes
                    If tvwSelectedChildItem.Checked And Not tvwSelectedChildItem.ImageKey = "domainerror" Then
                        If tvwSelectedChildItem.Tag = "server" Then
                            If Not varServer.ContainsKey("\\" & tvwSelectedChildItem.Text) Then
                                ' Keys get a leading double backslash, so SRV01 becomes \\SRV01
                                ' and maps to its grandparent's text; a server node fewer than two
                                ' levels deep throws here, and the catch ends the whole loop.
                                varServer.Add("\\" & tvwSelectedChildItem.Text, tvwSelectedChildItem.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' The helper repeats the server test on this same child before descending, and
                    ' its own catch keeps a failure there from stopping this loop.
                    GetSelectedServerinSubNodes(tvwSelectedChildItem, varServer)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "GetSelectedServersInTreeView")
        End Try
    End Sub
    Public Sub GetSelectedServerinSubNodes(ByRef tvwChildReference As TreeNode, ByRef varServer As Dictionary(Of String, String))
        Try
            Dim tvwSelectedChildItem0 As TreeNode
            'Checks for a tag to be servertype
            If tvwChildReference.Checked = True And Not tvwChildReference.ImageKey = "domainerror" Then
                If (tvwChildReference.Tag = "server") Then
                    If Not varServer.ContainsKey("\\" & tvwChildReference.Text) Then
                        varServer.Add("\\" & tvwChildReference.Text, tvwChildReference.Parent.Parent.Text)
                    End If
                End If
            End If
            If tvwChildReference.Nodes.Count > 0 Then
                For Each tvwSelectedChildItem0 In tvwChildReference.Nodes
                    GetSelectedServerinSubNodes(tvwSelectedChildItem0, varServer)
                Next tvwSelectedChildItem0
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizard", "GetSelectedServerinSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Passes the status tooltip and the profile combo box, given twice, to the shared helper when
    ''' the info button is clicked.
    ''' </summary>
    Private Sub ShowComputerProfileTip(ByVal sender As Object, ByVal e As EventArgs) Handles cmdInfo.Click
        ReportScheduling.DatabaseHelper.ShowTipForComputerProfile(StatusToolTip, ProfileCombo, ProfileCombo)
    End Sub
End Class
End Namespace
