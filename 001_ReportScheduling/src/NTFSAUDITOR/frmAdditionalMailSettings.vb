Namespace NTFSAUDITOR
''' <summary>
''' Additional e-mail settings of a Power Export or Archive task: SMTP server, sender, recipients,
''' subject and body. The wizards fill the boxes, show the dialog and read the boxes back on OK.
''' </summary>
Public Class frmAdditionalMailSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The boxes are created with the form, so their text can be set before the dialog is shown and
    ''' read after it closes.
    ''' </summary>
    Friend WithEvents txtMailServer As New TextBox
    Friend WithEvents txtFromAddress As New TextBox
    Friend WithEvents txtToAddress As New TextBox
    Friend WithEvents txtSubject As New TextBox
    Friend WithEvents txtMailBody As New TextBox
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdCancel As New Button

    Public Sub New()
        Me.Name = "frmAdditionalMailSettings"
        Me.Text = "Additional E-mail Settings"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(440, 330)
        Dim lblHeader As New Label With {.Location = New Point(12, 9), .Size = New Size(416, 45), .Text = NTFSAuditorCommon.mVariables.COMPOSE_MAIL_HEADER}
        Me.Controls.Add(lblHeader)
        Dim y As Integer = 60
        ' Each pair holds a label caption and the box it labels. Rows start at y = 60 and step 28,
        ' so the boxes sit at 60, 88, 116 and 144, and each label is offset 3 pixels down to line
        ' up with its box's text.
        For Each pair As Object() In New Object()() {New Object() {"&SMTP Server:", txtMailServer}, New Object() {"&From:", txtFromAddress}, New Object() {"&To:", txtToAddress}, New Object() {"S&ubject:", txtSubject}}
            Me.Controls.Add(New Label With {.Location = New Point(12, y + 3), .Size = New Size(90, 17), .Text = CStr(pair(0))})
            CType(pair(1), TextBox).SetBounds(105, y, 323, 20)
            Me.Controls.Add(CType(pair(1), TextBox))
            y += 28
        Next
        ' After the four rows y is 172, so the 100-pixel body box ends at 272, above the buttons
        ' at 295.
        Me.Controls.Add(New Label With {.Location = New Point(12, y + 3), .Size = New Size(90, 17), .Text = "&Body:"})
        txtMailBody.Multiline = True : txtMailBody.ScrollBars = ScrollBars.Vertical
        txtMailBody.SetBounds(105, y, 323, 100)
        Me.Controls.Add(txtMailBody)
        cmdOK.Text = "&OK" : cmdOK.SetBounds(272, 295, 75, 25)
        cmdCancel.Text = "&Cancel" : cmdCancel.SetBounds(353, 295, 75, 25)
        ' With these DialogResult values, a click closes the modal dialog with that result and no
        ' click handlers are needed.
        cmdOK.DialogResult = DialogResult.OK : cmdCancel.DialogResult = DialogResult.Cancel
        Me.Controls.Add(cmdOK) : Me.Controls.Add(cmdCancel)
        ' Enter presses OK and Esc presses Cancel.
        Me.AcceptButton = cmdOK : Me.CancelButton = cmdCancel
    End Sub
End Class
End Namespace
