' Displays progress while a data collector object runs a long job from inside this form.
' gProcessingInfo must be set before Load, which takes the caption and settings from it; the first
' Activated then calls the collector's named method on the UI thread. The collector writes into
' hidden text boxes, whose handlers copy the text to labels and pump messages so repaints and
' Cancel clicks get through.
Namespace ReportScheduling
Partial Friend Class ProgressDialog2
    Inherits System.Windows.Forms.Form

    Public gProcessingInfo As ProgressReporter
    ''' <summary>
    ''' Reset to False in Load and set True on first activation, so the callback runs once even
    ''' though Activated fires each time the form regains focus.
    ''' </summary>
    Private mbFirstTimeShow As Boolean

    Public Delegate Sub CancelHandler()

    Public Event OnCancelClicked As CancelHandler

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        txtOverallProcessDescription.Enabled = False
        txtCurrentProcessDescription.Enabled = False
        ' Handled only while the callback pumps messages, since the callback holds the UI thread.
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmProgressDialog_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If mbFirstTimeShow Then Exit Sub
        mbFirstTimeShow = True

        If Not gProcessingInfo.CancelButtonEnabled Then cmdCancel.Enabled = False

        ' Paint the dialog and restore the cursor now, because the callback blocks the thread
        ' until it returns.
        Me.Refresh()
        Me.Cursor = System.Windows.Forms.Cursors.Default
        System.Windows.Forms.Application.DoEvents()

        Dim lCallBackProcedureName As String = gProcessingInfo.CallBackProcedureName
        ' Late-bound call resolved by name at run time; an unknown name throws here.
        CallByName(gProcessingInfo.DataCollectorObject, lCallBackProcedureName, CallType.Method)


    End Sub

    Private Sub frmProgressDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim lDialogCaption As String = gProcessingInfo.DialogCaption
        If Not DatabaseHelper.ISEmpty(lDialogCaption) Then Me.Text = lDialogCaption
        txtOverallProcessDescription.Visible = False
        txtCurrentProcessDescription.Visible = False

        txtOverallProcessDescription.Enabled = True
        txtCurrentProcessDescription.Enabled = True

        mbFirstTimeShow = False
    End Sub

    Private Sub DoEvents1()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub DoEvents2()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
        ' The text box is hidden, so its text is shown through the label.
        lblCurrentProcessDescription.Text = txtCurrentProcessDescription.Text
    End Sub

    Private Sub txtHidden_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtHidden.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub txtOverallProcessDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtOverallProcessDescription.TextChanged
        lblOverallProcessDescription.Text = txtOverallProcessDescription.Text
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
End Namespace
