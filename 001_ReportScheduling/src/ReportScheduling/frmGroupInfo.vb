Namespace ReportScheduling
''' <summary>
''' Criteria > Add: one custom account for the account criteria of a report. OK adds a checked node
''' "SOURCE\Account" to gAcctNamesTree; its Tag is the two-character prefix that the criteria are
''' saved with and that the report engine reads: D (domain) or S (server), then U (user), L (local
''' group) or G (global group).
''' </summary>
Friend Class frmGroupInfo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller owns this tree. Nodes added here are keyed by the lower-cased display text, which
    ''' the duplicate check relies on.
    ''' </summary>
    Public gAcctNamesTree As TreeView
    Friend WithEvents optDomain As New RadioButton With {.Text = "&Domain", .Checked = True, .AutoSize = True}
    Friend WithEvents optServer As New RadioButton With {.Text = "&Server", .AutoSize = True}
    Friend WithEvents txtSource As New TextBox
    Friend WithEvents txtAccount As New TextBox
    Friend WithEvents cboType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents cmdOK As New Button With {.Text = "&OK"}
    Friend WithEvents cmdCancel As New Button With {.Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmGroupInfo"
        Me.Text = "Add Account"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(340, 165)
        optDomain.Location = New Point(110, 10) : optServer.Location = New Point(220, 10)
        Me.Controls.Add(New Label With {.Text = "Domain/Server:", .Location = New Point(12, 42), .AutoSize = True})
        Me.Controls.Add(New Label With {.Text = "&Account name:", .Location = New Point(12, 72), .AutoSize = True})
        Me.Controls.Add(New Label With {.Text = "Account &type:", .Location = New Point(12, 102), .AutoSize = True})
        txtSource.SetBounds(110, 39, 218, 20) : txtAccount.SetBounds(110, 69, 218, 20) : cboType.SetBounds(110, 99, 218, 21)
        cboType.Items.AddRange(New Object() {"User Account", "Local Group", "Global Group"})
        cboType.SelectedIndex = 0
        cmdOK.SetBounds(172, 132, 75, 25) : cmdCancel.SetBounds(253, 132, 75, 25)
        Me.Controls.AddRange(New Control() {optDomain, optServer, txtSource, txtAccount, cboType, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK : Me.CancelButton = cmdCancel
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Leading backslashes are stripped, so \\SERVER becomes SERVER.
        Dim strSource As String = Trim(txtSource.Text).TrimStart("\"c)
        Dim strAccount As String = Trim(txtAccount.Text)
        ' Both parts are required and neither may contain a pipe; either failure keeps the dialog
        ' open.
        If strSource = "" Or strAccount = "" Or InStr(strSource & strAccount, "|") > 0 Then
            MessageBox.Show("Enter the domain or server name and the account name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Only the source is upper-cased; the account keeps its typed case in the displayed text.
        Dim strText As String = UCase(strSource) & "\" & strAccount
        If gAcctNamesTree IsNot Nothing Then
            ' Keys are lower-cased, so DOM\Bob and DOM\bob both map to the key dom\bob and count
            ' as the same account.
            If gAcctNamesTree.Nodes.ContainsKey(LCase(strText)) Then
                MessageBox.Show("The account '" & strText & "' is already in the list.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim objNode As TreeNode = gAcctNamesTree.Nodes.Add(LCase(strText), strText)
            ' The prefix is the source letter plus a type letter picked from ULG by combo
            ' position. For example, Server with Global Group gives index 2, Mid("ULG", 3, 1) = G,
            ' so the Tag is SG.
            objNode.Tag = IIf(optDomain.Checked, "D", "S") & Mid("ULG", cboType.SelectedIndex + 1, 1)
            objNode.Checked = True
        End If
        ' Returns OK even when no tree was supplied, in which case nothing was added.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
