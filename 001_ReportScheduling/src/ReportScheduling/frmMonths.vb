Namespace ReportScheduling
''' <summary>
''' Months in which a monthly task runs. Reads and writes m_TaskMonthsSel.m_varMonthsSel, the
''' upper-cased month names joined with " | " (all twelve when the task has none yet).
''' </summary>
Friend Class frmMonths
    Inherits System.Windows.Forms.Form

    Public m_TaskMonthsSel As ScheduledTaskSettings
    Friend WithEvents lstMonths As New CheckedListBox With {.CheckOnClick = True}
    Friend WithEvents cmdOK As New Button With {.Text = "&OK"}
    Friend WithEvents cmdCancel As New Button With {.Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmMonths"
        Me.Text = "Select Months"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(220, 260)
        lstMonths.SetBounds(12, 12, 196, 205)
        cmdOK.SetBounds(52, 226, 75, 25) : cmdCancel.SetBounds(133, 226, 75, 25)
        Me.Controls.AddRange(New Control() {lstMonths, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK : Me.CancelButton = cmdCancel
    End Sub

    Private Sub frmMonths_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim strSelected As String = String.Empty
        ' m_varMonthsSel may be Nothing, which leaves the selection empty.
        If m_TaskMonthsSel IsNot Nothing AndAlso m_TaskMonthsSel.m_varMonthsSel IsNot Nothing Then strSelected = CStr(m_TaskMonthsSel.m_varMonthsSel)
        Dim selected As New List(Of String)
        ' Splitting on the bare pipe and trimming each piece reads the " | " separator that OK
        ' writes: "JANUARY | MARCH" gives JANUARY and MARCH.
        For Each s As String In Split(strSelected, "|")
            If Trim(s) <> "" Then selected.Add(UCase(Trim(s)))
        Next
        lstMonths.Items.Clear()
        For Each strMonth As String In DatabaseHelper.GetMonthNames()
            ' Names are compared upper-cased, so the stored case does not matter. An empty
            ' selection checks every month.
            lstMonths.Items.Add(strMonth, selected.Count = 0 OrElse selected.Contains(UCase(strMonth)))
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' An empty selection is refused, since Load would read it back as all twelve months.
        If lstMonths.CheckedItems.Count = 0 Then
            MessageBox.Show("Select at least one month.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If m_TaskMonthsSel IsNot Nothing Then
            ' Checked items are joined in list order, upper-cased, with " | " between them; this
            ' is the form Load splits again.
            m_TaskMonthsSel.m_varMonthsSel = Join(lstMonths.CheckedItems.Cast(Of String)().Select(Function(s) UCase(s)).ToArray(), " | ")
        End If
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
