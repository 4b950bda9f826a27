' Shows a progress dialog and runs a long job from inside its own Activated event. The job is
' chosen by name from gProcessingInfo, and only "SearchGrid" is dispatched, to its
' DataCollectorObject. gProcessingInfo must be assigned before the form is shown, because
' Activated and Resize both read it. The Cancel button only raises OnCancelClicked; stopping the
' work is left to whoever handles that event.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSAuditorDomainScanner
Public Class frmFindProgressDialog
    Inherits System.Windows.Forms.Form
    Public gProcessingInfo As FindProcessingDialog
    Private mInActivateEvent As Boolean
    Private bCurrentProgressLabelVisible As Boolean
   
    Public Event OnCancelClicked() 'This happens when the Cancel button is clicked
   
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmFindProgressDialog_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Dim sCallBackProcedureName As String
        ' The flag is set here and cleared only in Load, so the callback runs once per loaded form
        ' even though Activated fires again whenever focus returns.
        If mInActivateEvent Then Exit Sub 'we should not get multiple copies of this call
        mInActivateEvent = True
        cmdCancel.Enabled = True
        If gProcessingInfo.CancelButtonEnabled = False Then cmdCancel.Enabled = False
        bCurrentProgressLabelVisible = gProcessingInfo.CurrentProgressLabelVisible
        lblCurrentProcessDescription.Visible = bCurrentProgressLabelVisible
        ' Refresh and DoEvents let the dialog paint with its final settings before SearchGrid runs
        ' synchronously inside this handler.
        Me.Refresh()
        Me.Cursor = System.Windows.Forms.Cursors.Default
        System.Windows.Forms.Application.DoEvents()
        sCallBackProcedureName = gProcessingInfo.CallBackProcedureName
        Select Case sCallBackProcedureName
            Case "SearchGrid"
                gProcessingInfo.DataCollectorObject.SearchGrid()
            Case Else
                'UNSUPPORTED CALLBACK PASSED

        End Select
    End Sub

    Private Sub frmFindProgressDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        mInActivateEvent = False
        bCurrentProgressLabelVisible = False
        lblCurrentProcessDescription.Visible = False
    End Sub

    Private Sub frmFindProgressDialog_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next
        ' The layout is worked out in twips. With a client width of 4000 twips and a button width
        ' of 1200, the button is centred at a left of 1400 and sits 100 twips above the bottom
        ' edge. Both labels are 60 twips narrower than the client area.
        cmdCancel.Left = TwipsToPixelsX((PixelsToTwipsX(Me.ClientRectangle.Width) - PixelsToTwipsX(cmdCancel.Width)) / 2)
        cmdCancel.Top = TwipsToPixelsY(PixelsToTwipsY(Me.ClientRectangle.Height) - PixelsToTwipsY(cmdCancel.Height) - 100)
        lblOverallProcessDescription.Width = TwipsToPixelsX(PixelsToTwipsX(Me.ClientRectangle.Width) - 60)
        lblCurrentProcessDescription.Width = TwipsToPixelsX(PixelsToTwipsX(Me.ClientRectangle.Width) - 60)

        bCurrentProgressLabelVisible = gProcessingInfo.CurrentProgressLabelVisible
        ' With the second label shown, the overall label spans 120 to 705 twips, and the current
        ' label starts below it at 780.
        If bCurrentProgressLabelVisible = True Then
            lblOverallProcessDescription.Top = TwipsToPixelsY(120)
            lblCurrentProcessDescription.Top = TwipsToPixelsY(780)
            lblOverallProcessDescription.Height = TwipsToPixelsY(585)
            lblCurrentProcessDescription.Height = TwipsToPixelsY(555)
        End If


    End Sub

    
    Private Sub lblCurrentProcessDescription_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblCurrentProcessDescription.Click
        ' Clicking either label only pumps pending window messages.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    
    Private Sub lblOverallProcessDescription_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblOverallProcessDescription.Click
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
End Namespace
