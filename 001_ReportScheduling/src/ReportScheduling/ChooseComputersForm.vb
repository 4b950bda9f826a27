' A dialog that lets the user tick domains or servers in the tvwEnterprise tree while tvSel keeps
' the running selection. Before showing it, the caller sets GStr_SrcFrmName and the task,
' domain-list or domain-name fields. Load fills the tree and seeds tvSel according to that caller
' name. Clicking a node or pressing Space or Enter switches its image between "uncheckednew" and
' "checkednew" and adds or removes a tvSel node keyed by the node's Name. Expanding a domain whose
' first child is a "torch" placeholder loads its servers on demand and re-marks any that are
' already selected. OK writes the selection back only for the "frmSelectHosts" caller.
Imports System.Runtime.InteropServices
Namespace ReportScheduling
Friend Class ChooseComputersForm
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Public fields the opener fills in before showing the form; GStr_SrcFrmName selects which
    ''' branch runs in Load, AfterExpand, NodeMouseClick and OK.
    ''' </summary>
    Public gstrTaskName, GStr_SrcFrmName As String
    Public GStr_DomLst As String
    Public GStrDomainName As String
    Public GBUnloadNow As Boolean

    ''' <summary>
    ''' Set by arrow keys in KeyDown; the next NodeMouseClick clears it and returns without
    ''' toggling.
    ''' </summary>
    Dim bPrevent As Boolean
    ''' <summary>
    ''' Running count of servers ticked while the caller is "frmComparison0", capped at ServerLI
    ''' (5).
    ''' </summary>
    Dim ServerX As Short
    Const ServerLI As Short = 5

    Private Sub cbnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbnCancel.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' For "frmSelectHosts", rebuilds lstFavourites from tvSel; for any other caller, OK just
    ''' closes. On Error Resume Next passes over any failure.
    ''' </summary>
    Private Sub cbnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbnOK.Click

        On Error Resume Next
        Dim i As Integer
        Dim objLst As Object = Nothing

        Select Case GStr_SrcFrmName
            Case "frmSelectHosts"
                If GStr_SrcFrmName = "frmSelectHosts" Then
                    objLst = frmSelectHosts.lstFavourites
                End If


                With objLst
                    .Items.Clear()

                    For i = 0 To tvSel.Nodes.Count - 1
                        ' Drops everything up to the first backslash: "DCORP\SRV01" gives InStr =
                        ' 6 and Mid from 7, so "SRV01". A key with no backslash gives InStr = 0
                        ' and is kept whole.
                        .Items.Add(Mid(tvSel.Nodes(i).Name, InStr(tvSel.Nodes(i).Name, "\") + 1))
                    Next i
                End With
        End Select

        Me.Close()
    End Sub

    Private Sub frmChooseComputers_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error Resume Next
        Dim strDoms() As String
        Dim i As Short
        Dim objLst As Object = Nothing

        Select Case GStr_SrcFrmName

            Case "frmSchedule"
                DatabaseHelper.FillTreeWithDomains(tvwEnterprise, False, True, "unchecked", False)
                Me.Text = "Select Domains/Servers for " & NTFSAuditorCommon.mGlob.Quotes(gstrTaskName)

                ' GStr_DomLst is comma-separated; for "CORP,CORP\SRV1", tvSel gets keys "DCORP"
                ' and "DCORP\SRV1", and only the domain entry "CORP" has its tree node set to
                ' "checked".
                If GStr_DomLst <> "" Then
                    strDoms = Split(GStr_DomLst, ",")
                    For i = 0 To UBound(strDoms)
                        tvSel.Nodes.Add("D" & strDoms(i), "")
                        If InStr(strDoms(i), "\") = 0 Then
                            tvwEnterprise.Nodes("D" & strDoms(i)).ImageKey = "checked"
                        End If
                    Next i
                End If

                strDoms = Nothing

            Case "frmSelectHosts"

                tvwEnterprise.ShowRootLines = True
                tvwEnterprise.ShowLines = True
                tvwEnterprise.ShowPlusMinus = True
                ' Seeds tvSel with "D" & domain & "\" & each existing favourite, so the keys match
                ' server node names and MarkSelectedNodes can tick them.
                DatabaseHelper.FillTreeWithComputers(tvwEnterprise, Nothing, False, "uncheckednew", GStrDomainName, False)
                Me.Text = "Select Servers for " & NTFSAuditorCommon.mGlob.Quotes(GStrDomainName)

                If GStr_SrcFrmName = "frmSelectHosts" Then
                    objLst = frmSelectHosts.lstFavourites
                End If

                For i = 0 To objLst.Items.Count - 1
                    tvSel.Nodes.Add("D" & GStrDomainName & "\" & objLst.Items(i), "")
                Next i

                MarkSelectedNodes(Nothing)

        End Select
        ' Expands the first root node, which raises AfterExpand and can trigger lazy loading.
        tvwEnterprise.Nodes(0).Expand()
    End Sub

    Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand


        With eventArgs.Node
            If .ImageKey = "net" Then Exit Sub

            ' A "torch" first child marks a domain whose servers have not been loaded yet; "net"
            ' nodes are skipped above.
            If .FirstNode.ImageKey = "torch" Then
                MainForm.MessageLabel.Text = "Searching servers in '" & .Text & "' domain..."

                Select Case GStr_SrcFrmName
                    Case "frmComparison1"
                        DatabaseHelper.FillTreeWithComputers(tvwEnterprise, eventArgs.Node, False, "greencomputer", "", True)
                    Case Else
                        DatabaseHelper.FillTreeWithComputers(tvwEnterprise, eventArgs.Node, False, "uncheckednew", "", True)
                End Select

                ' Marks existing selections only if the load actually replaced the placeholder.
                If .FirstNode.ImageKey <> "torch" Then

                    MarkSelectedNodes(eventArgs.Node)
                End If

                ' DoEvents lets the status text paint before it is cleared.
                System.Windows.Forms.Application.DoEvents()

                MainForm.MessageLabel.Text = ""
            End If
        End With
    End Sub

    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        Dim SHIFT, KEYCODE As Short

        KEYCODE = eventArgs.KeyCode
        SHIFT = eventArgs.KeyData \ &H10000
        Select Case KEYCODE
            Case System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down
                ' Arrow keys only move the tree selection, so the flag makes the next
                ' NodeMouseClick return without toggling.
                bPrevent = True
            Case Else
                bPrevent = False
        End Select

    End Sub

    Private Sub tvwEnterprise_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwEnterprise.KeyPress
        Dim KeyAscii As Short


        KeyAscii = Asc(eventArgs.KeyChar)
        On Error Resume Next
        ' Space (32) and Enter (13) toggle the selected node by calling the click handler with a
        ' synthetic event, after clearing bPrevent so the call is not skipped.
        If KeyAscii = 32 Or KeyAscii = 13 Then
            KeyAscii = 0

            bPrevent = False
            tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If

        ' Setting KeyChar to Chr(0) and Handled to True stops the tree from handling the key any
        ' further.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True

    End Sub

    Private Sub tvwEnterprise_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick

        With eventArgs.Node

            On Error Resume Next

            If bPrevent Then bPrevent = False : Exit Sub

            ' Only "uncheckednew" and "checkednew" nodes toggle; nodes with any other image key
            ' are left alone.
            If .ImageKey = "uncheckednew" Then

                If GStr_SrcFrmName = "frmComparison0" Then
                    ' In "frmComparison0" mode a sixth tick is refused with a message, and ServerX
                    ' is raised only when a tick is accepted.
                    If ServerX >= ServerLI Then
                        MsgBox("Not More than " & ServerLI & " servers can be compared.", MsgBoxStyle.Information, "NTFS Security Auditor")
                        Exit Sub
                    End If
                    ServerX += 1
                End If
                .ImageKey = "checkednew"
                .SelectedImageKey = "checkednew"
                ' Nodes without a Name are keyed "D" & Text in tvSel; unticking at 660 rebuilds
                ' the same key to find the entry to remove.
                If (.Name = "") Then
                    Me.tvSel.Nodes.Add("D" & .Text, .Text)
                Else
                    Me.tvSel.Nodes.Add(.Name, .Name)
                End If
            ElseIf .ImageKey = "checkednew" Then
                .ImageKey = "uncheckednew"
                .SelectedImageKey = "uncheckednew"
                If GStr_SrcFrmName = "frmComparison0" Then
                    ServerX -= 1
                End If
                Me.tvSel.Nodes.RemoveAt(Me.tvSel.Nodes.Item(IIf((.Name = ""), "D" & .Text, .Name)).Index)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Walks tvSel from its first node through its siblings. Each entry whose key contains the
    ''' parent's text followed by "\" causes the first tvwEnterprise node with that Name, searched
    ''' at any depth, to be set to "checkednew". For example, parent "CORP" matches key
    ''' "DCORP\SRV1".
    ''' </summary>
    Private Sub MarkSelectedNodes(Optional ByRef ndeParent As System.Windows.Forms.TreeNode = Nothing)
        Dim ndeTree As System.Windows.Forms.TreeNode

        On Error Resume Next

        If tvSel.Nodes.Count = 0 Then Exit Sub

        ndeTree = tvSel.Nodes(0)

        Do

            If InStr(ndeTree.Name, ndeParent.Text & "\") Then
                tvwEnterprise.Nodes.Find(ndeTree.Name, True)(0).ImageKey = "checkednew"
            End If

            ndeTree = ndeTree.NextNode
        Loop Until ndeTree Is Nothing

    End Sub
End Class
End Namespace
