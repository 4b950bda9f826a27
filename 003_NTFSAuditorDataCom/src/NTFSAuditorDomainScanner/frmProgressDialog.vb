' A modal-style progress window runs a caller-supplied work routine on its own UI thread and shows
' that routine's progress. Before showing the form, the caller fills gProcessingInfo. On the first
' activation or show, the form applies the cancel setting, paints itself, and then calls the named
' method on the supplied object by late binding. The work routine reports progress by writing to
' hidden text boxes, whose text is copied into visible labels, and each change pumps the message
' queue. Cancel raises OnCancelClicked for the caller to handle.
#Region "Imports Directives"


#End Region

Namespace Global.NTFSAuditorDomainScanner
Public Class frmProgressDialog

#Region "Private Variables"

    ''' <summary>
    ''' Reset in Load and set only once gProcessingInfo is present, so the callback runs at most
    ''' once per load; if gProcessingInfo is still Nothing, a later activation can still start it.
    ''' </summary>
    Private bAlreadyActivated As Boolean

#End Region

#Region "Public Variables"
    
    ''' <summary>
    ''' Supplies CancelButtonEnabled, DataCollectorObject and CallBackProcedureName.
    ''' </summary>
    Public gProcessingInfo As ProcessingDialog

#End Region

#Region "Events"

    Public Event OnCancelClicked()

#End Region

#Region "Event Handlers"

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The text boxes are disabled before the event is raised, so handlers of OnCancelClicked
        ' run after they are disabled.
        Me.txtOverallProcessDescription.Enabled = False
        Me.txtCurrentProcessDescription.Enabled = False

        RaiseEvent OnCancelClicked()
    End Sub

    ' Shown as well: without a window manager (Xvfb) a form is never activated; bAlreadyActivated keeps it to one run.
    Private Sub frmProgressDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.Shown

        If Not bAlreadyActivated Then
            If Not gProcessingInfo Is Nothing Then
                bAlreadyActivated = True
                If gProcessingInfo.CancelButtonEnabled = False Then
                    Me.cmdCancel.Enabled = False
                End If
                Me.Refresh()
                Me.Cursor = Cursors.Default
                ' The callback below runs on this thread and blocks the handler until it returns,
                ' so the form is painted and pending messages are handled first.
                System.Windows.Forms.Application.DoEvents()

                ' Call the supplied Background callback procedure
                CallByName(gProcessingInfo.DataCollectorObject, gProcessingInfo.CallBackProcedureName, CallType.Method)
            End If

        End If


    End Sub

    Private Sub frmProgressDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub frmProgressDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bAlreadyActivated = False
        ' We don't want on screen objects to be visible object.
        txtOverallProcessDescription.Visible = False
        txtCurrentProcessDescription.Visible = False
        txtOverallProcessDescription.Enabled = True
        txtCurrentProcessDescription.Enabled = True
        ' The title starts at 0% with a leading space.
        Text = Space(1) & "0% Completed"
    End Sub

    Private Sub lblCurrentProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCurrentProcessDescription.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub lblOverallProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblOverallProcessDescription.TextChanged
        System.Windows.Forms.Application.DoEvents()
    End Sub

#Region "Private Sub txtCurrentProcessDescription_TextChanged"

    Private Sub txtCurrentProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged

        ' The work routine updates the label indirectly through this hidden box.
        lblCurrentProcessDescription.Text = txtCurrentProcessDescription.Text

    End Sub

#End Region

    ''' <summary>
    ''' Setting this hidden box's text is only a way to pump messages during long work.
    ''' </summary>
    Private Sub txtHidden_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHidden.TextChanged
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub txtOverallProcessDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOverallProcessDescription.TextChanged

        lblOverallProcessDescription.Text = txtOverallProcessDescription.Text
        System.Windows.Forms.Application.DoEvents()

    End Sub

#End Region

End Class
End Namespace
