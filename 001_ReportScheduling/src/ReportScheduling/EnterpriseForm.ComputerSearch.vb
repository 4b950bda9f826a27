' Walks a tree view depth-first, copying each checked node tagged "server" into tvwSelected and
' adding its bare computer name to the caller's colServers list. It also sets the form field
' _anyNodeChecked when any node is checked; this code only ever sets it to True. A click handler
' shows a tooltip for the chosen scan profile.
Namespace ReportScheduling
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form

    'Checks whether any computers have been selected
    'Stores report information
    'Recursive function which searches and returns all computers under the selected parent node
    Sub SearchSubNodesForComputers(ByRef PresentNode As System.Windows.Forms.TreeNode, ByRef colServers As List(Of String), ByRef blnStandardReport As Boolean)
        Dim SubNode As System.Windows.Forms.TreeNode
        ' Local to each call and starts False, so in domain standard-report mode at most one
        ' server per call is added to tvwSelected. That server comes from the present node or one
        ' of its direct children, and colServers still gets every checked server.
        Dim blnServerAdded As Boolean
        Try
            If PresentNode.Checked = True Then
                _anyNodeChecked = True
                If gobjReportInfo.IsDomainReport = True And blnStandardReport Then
                    If blnServerAdded = False Then
                        If PresentNode.Tag = "server" AndAlso Not tvwSelected.Nodes.ContainsKey(PresentNode.Name) Then
                            tvwSelected.Nodes.Add(PresentNode.Name, PresentNode.Text)
                            blnServerAdded = True
                        End If
                    End If
                Else
                    If PresentNode.Tag = "server" AndAlso Not tvwSelected.Nodes.ContainsKey(PresentNode.Name) Then
                        tvwSelected.Nodes.Add(PresentNode.Name, PresentNode.Text)
                    End If
                End If
                ' Keeps only the text after the first backslash, so "DOMAIN\PC01" gives InStr 7,
                ' Mid from 8, and "PC01". A name with no backslash gives InStr 0 and is kept
                ' whole.
                If PresentNode.Tag = "server" AndAlso Not colServers.Contains(Mid(PresentNode.Name, InStr(PresentNode.Name, "\") + 1)) Then
                    colServers.Add(Mid(PresentNode.Name, InStr(PresentNode.Name, "\") + 1))
                End If
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each SubNode In PresentNode.Nodes
                    If SubNode.Checked = True Then
                        _anyNodeChecked = True
                        If gobjReportInfo.IsDomainReport = True And blnStandardReport Then
                            If blnServerAdded = False Then
                                If SubNode.Tag = "server" Then
                                    tvwSelected.Nodes.Add(SubNode.Name, SubNode.Text)
                                    blnServerAdded = True
                                End If
                            End If
                        Else
                            If SubNode.Tag = "server" Then
                                tvwSelected.Nodes.Add(SubNode.Name, SubNode.Text)
                            End If
                        End If

                        If SubNode.Tag = "server" AndAlso Not colServers.Contains(Mid(SubNode.Name, InStr(SubNode.Name, "\") + 1)) Then
                            colServers.Add(Mid(SubNode.Name, InStr(SubNode.Name, "\") + 1))
                        End If
                    End If
                    ' Recurses into every child, checked or not, so checked servers at any depth
                    ' are reached.
                    SearchSubNodesForComputers(SubNode, colServers, blnStandardReport)
                Next
            End If
        Catch oEx As Exception
            ' The exception is logged and swallowed, so entries added before the failure remain.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "SearchSubNodesForComputers")
        End Try
    End Sub

    Private Sub ShowProfileTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles InfoButtonControl.Click
        Call DatabaseHelper.ShowTipForComputerProfile(InfoToolTip, cboScanProfiles, cboScanProfiles)
    End Sub

End Class
End Namespace
