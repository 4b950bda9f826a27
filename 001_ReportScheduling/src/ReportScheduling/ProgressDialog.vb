' Progress window for a long task that runs on the UI thread. The caller must set gProcessingInfo
' before the form is shown. On the first activation the form applies its cancel-button setting,
' repaints, and then calls the method named by CallBackProcedureName on DataCollectorObject
' through CallByName. Progress is reported through the text boxes, whose handlers copy the text to
' labels and call Application.DoEvents so the window keeps repainting while the work runs. Cancel
' only raises OnCancelClicked; stopping the task is up to the subscriber.
Namespace ReportScheduling
Partial Friend Class ProgressDialog
	Inherits System.Windows.Forms.Form

	Public gProcessingInfo As ProgressReporter
	''' <summary>
	''' Activated fires each time the form regains focus. This flag makes sure the task starts only
	''' once.
	''' </summary>
	Private mblnFormShown As Boolean
    Public Event OnCancelClicked As CancelClickedHandler

    Public Delegate Sub CancelClickedHandler()

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        ' The description boxes are disabled before the event is raised.
        OverallProcessDescription.Enabled = False
        txtCurrentProcessDescription.Enabled = False
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmProgressDialog_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If Not mblnFormShown AndAlso gProcessingInfo IsNot Nothing Then
            mblnFormShown = True
            If gProcessingInfo.CancelButtonEnabled = False Then CancelButton.Enabled = False
            Me.Refresh()
            Me.Cursor = Cursors.Default
            Application.DoEvents()

            'Call method in requesting object to start processing.
            Dim strCallBackProcedureName As String = gProcessingInfo.CallBackProcedureName
            ' CallByName is late-bound and synchronous. The name must match a method on
            ' DataCollectorObject, and Activated does not return until that method finishes.
            CallByName(gProcessingInfo.DataCollectorObject, strCallBackProcedureName, CallType.Method)

        End If
    End Sub

    Private Sub frmProgressDialog_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


    End Sub

    Private Sub frmProgressDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Clearing the flag on Load lets the next activation start the callback.
        mblnFormShown = False
        'Set the display status of the progress dialog
        OverallProcessDescription.Visible = False
        txtCurrentProcessDescription.Visible = False

        'Set the enable status of the progress dialog
        OverallProcessDescription.Enabled = True
        txtCurrentProcessDescription.Enabled = True

        'Set the form Title
        Me.Text = Space(1) & "0% Completed"
    End Sub

    Private Sub lblCurrentProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CurrentProcessDescriptionLabel.TextChanged
        ' DoEvents lets the label repaint while the task is still blocking the UI thread.
        Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OverallProcessDescriptionLabel.TextChanged
        Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        'Replicate the Comments.
        CurrentProcessDescriptionLabel.Text = txtCurrentProcessDescription.Text
    End Sub

    Private Sub txtHidden_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HiddenTextBox.TextChanged
        ' Changing the hidden text box's text is another way to pump pending window messages.
        Application.DoEvents()
    End Sub

    Private Sub txtOverallProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OverallProcessDescription.TextChanged
        'Replicate the description.
        OverallProcessDescriptionLabel.Text = OverallProcessDescription.Text
        Application.DoEvents()
    End Sub

End Class
End Namespace
