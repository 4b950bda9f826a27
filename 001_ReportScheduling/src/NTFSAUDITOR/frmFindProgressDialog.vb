Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace NTFSAUDITOR
Public Class frmFindProgressDialog
	
	'Processing Info for this dialog
    Public gProcessingInfo As FindProcessingDialog
	
	'Variable that helps prevent the Form_Load from executing more than once
	Private mLoaded As Boolean
	Private mCurrentProgressLabelVisible As Boolean
	
	
	'===========================================================================
	' Cancel Clicked Event
	'===========================================================================
	Event OnCancelClicked()
	
	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		RaiseEvent OnCancelClicked()
	End Sub
	
	Private Sub frmFindProgressDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Dim strCallBackProcedureName As String
		
		'---- Make sure that we don't execute this activate event more than once
        If mLoaded Then Exit Sub
        ' The flag is set before the search starts, because Activated fires again whenever the
        ' dialog regains focus and must not restart it.
        mLoaded = True
		
		'---- One-time only initialization ----
		'---- Control Initialization
		
		'   Is the cancel button enabled
		cmdCancel.Enabled = True
		If Not gProcessingInfo.CancelButtonEnabled Then
			cmdCancel.Enabled = False
		End If
		
		'   Current Operation Visible
        mCurrentProgressLabelVisible = gProcessingInfo.CurrentProgressLabelVisible
        lblCurrentProcessDescription.Visible = mCurrentProgressLabelVisible
		
		'   Refresh the screen to make sure all the buttons/labels draw
		Me.Refresh()
		
		'---- Make sure the cursor is normal in case it was disabled accidentally
		'---- This correction is needed mostly when coming out of debug mode
		Me.Cursor = System.Windows.Forms.Cursors.Default
		' Lets the pending paint messages run before the search starts.
		Application.DoEvents()

        strCallBackProcedureName = gProcessingInfo.CallBackProcedureName

        ' The search runs inside this handler, so Activated returns only after SearchGrid does;
        ' any other callback name starts nothing.
        If strCallBackProcedureName = "SearchGrid" Then
            gProcessingInfo.DataCollectorObject.SearchGrid()

        End If
	End Sub
	
	Private Sub frmFindProgressDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mLoaded = False
        mCurrentProgressLabelVisible = False
        lblCurrentProcessDescription.Visible = False
	End Sub
	
	Private Sub frmFindProgressDialog_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' If gProcessingInfo is not yet assigned, the read below fails and is skipped, leaving the
        ' earlier flag value.
        On Error Resume Next

        ' At 15 twips per pixel, a 222 px client and 75 px button give (3330 - 1125) / 2 = 1102.5
        ' twips, or 73.5 px, which CInt rounds to 74.
        Me.cmdCancel.Left = CInt(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - VB6.PixelsToTwipsX(Me.cmdCancel.Width)) / 2))
		Me.cmdCancel.Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(Me.cmdCancel.Height) - 100))
        Me.lblOverallProcessDescription.Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - 60))
        Me.lblCurrentProcessDescription.Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - 60))

        mCurrentProgressLabelVisible = Me.gProcessingInfo.CurrentProgressLabelVisible
        ' When hidden, the labels keep their designer heights and tops.
        If mCurrentProgressLabelVisible Then
            lblOverallProcessDescription.Top = CInt(VB6.TwipsToPixelsY(120))
            lblCurrentProcessDescription.Top = CInt(VB6.TwipsToPixelsY(780))
            lblOverallProcessDescription.Height = CInt(VB6.TwipsToPixelsY(585))
            lblCurrentProcessDescription.Height = CInt(VB6.TwipsToPixelsY(555))

        End If


    End Sub
	
	Private Sub lblCurrentProcessDescription_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCurrentProcessDescription.Click
		Application.DoEvents()
	End Sub
	Private Sub lblOverallProcessDescription_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblOverallProcessDescription.Click
		Application.DoEvents()
	End Sub
End Class
End Namespace
