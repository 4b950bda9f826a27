' Wraps a progress form so a long-running collection job can show status text, drive a progress
' bar and receive cancellation. ShowDialog gives the form a back-reference to this object and
' shows it modally. Each update and getter first checks that a form is assigned and that the
' active flag is still true; ShowDialog sets that flag and CloseDialog clears it. Otherwise the
' call does nothing or returns 0, Nothing or "". Cancellation flows from the form's cancel event
' to a raised event, the shared NTFSAuditorCommon.mGlob.isReportCancelled flag, and the letter C
' written into the form's hidden text box, whose handle and text are exposed here. Each instance
' also records a weak reference to itself in a shared list.
Namespace Global.NTFSAuditorDomainScanner
Public Class ProcessingDialog

    Private Const CALLBACK_PROCEDURE As String = "Prepare"
    ''modified on 18th dec 06 WEB27CANEXPT
    Private Shared arrInstanceRefs As New ArrayList

    ''' <summary>
    ''' True only between ShowDialog and CloseDialog, so calls made before the form is shown or
    ''' after it is closed are silently ignored.
    ''' </summary>
    Private blnProcessingDialogIsActive As Boolean
    '''modified on 18th dec 06 WEB27CANEXPT
    Public Event onReportCollectionCanceled()

    ''' <summary>
    ''' Declared WithEvents so objProgressDlg_OnCancelClicked follows whichever form is assigned
    ''' through ProgressDialog; assigning a new form moves the handler to it.
    ''' </summary>
    Private WithEvents objProgressDlg As frmProgressDialog
    Private blnCancelButtonEnabled As Boolean
    Private blnCancelButtonVisible As Boolean
    Private mstrDialogCaption As String
    Private mvarDataCollectorObject As Object
    ''' <summary>
    ''' Starts at 0, so a first SetProgress call that works out to 0% leaves the form's title
    ''' unchanged.
    ''' </summary>
    Private mlngLastPercentComplete As Integer
    Private mblnProgressBarVisible As Boolean

    Public Property DialogCaption() As String
        Get
            DialogCaption = mstrDialogCaption
        End Get
        Set(ByVal Value As String)
            ' Leading and trailing spaces are dropped, so "  Scan " is stored as "Scan".
            mstrDialogCaption = Trim(Value)
        End Set
    End Property

    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal Value As Object)
            ' The Object value is converted to frmProgressDialog on assignment, so assigning any
            ' other kind of object raises a cast error here.
            objProgressDlg = Value
        End Set
    End Property

    Public Property DataCollectorObject() As Object
        Get
            DataCollectorObject = mvarDataCollectorObject
        End Get
        Set(ByVal Value As Object)
            mvarDataCollectorObject = Value
        End Set
    End Property

    Public Property CancelButtonEnabled() As Boolean
        Get
            CancelButtonEnabled = blnCancelButtonEnabled
        End Get
        Set(ByVal Value As Boolean)
            blnCancelButtonEnabled = Value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            CancelButtonVisible = blnCancelButtonVisible
        End Get
        Set(ByVal Value As Boolean)
            blnCancelButtonVisible = Value
        End Set
    End Property

    Public ReadOnly Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = CALLBACK_PROCEDURE
        End Get
    End Property

    Public Sub ShowDialog()
        ' If no form has been set, we won't even
        ' attempt to display the dialog
        If Not objProgressDlg Is Nothing Then
            ' Set before showing because the next call blocks, and any updates made while the form
            ' is open must pass the active check.
            blnProcessingDialogIsActive = True
            ' Gives the form a reference back to this object so its own code can call the methods
            ' below.
            objProgressDlg.gProcessingInfo = Me

            ' Modal call: it returns only after the form has been closed, for example through
            ' CloseDialog.
            objProgressDlg.ShowDialog()
            ' Processes any window messages still pending once the modal form has gone.
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    Public Sub CloseDialog()
        ' If no form has been set, simply return
        If Not objProgressDlg Is Nothing Then
            ' The flag check makes a second CloseDialog call do nothing.
            If blnProcessingDialogIsActive = True Then
                blnProcessingDialogIsActive = False
                objProgressDlg.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defaults: inactive, with the cancel button recorded as enabled and visible.
    ''' </summary>
    Private Sub Initialize_Renamed()
        blnProcessingDialogIsActive = False
        blnCancelButtonEnabled = True
        blnCancelButtonVisible = True
    End Sub

    ''' <summary>
    ''' A WeakReference is stored so the shared list does not keep instances alive, and SyncLock
    ''' serialises additions when several instances are built on different threads.
    ''' </summary>
    Public Sub New()
        ''modified on 18th dec 06 WEB27CANEXPT
        SyncLock (arrInstanceRefs)
            ' add to array
            arrInstanceRefs.Add(New WeakReference(Me))
        End SyncLock
        Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Order: subscribers hear the event first, then the shared cancel flag is set, then SetCancel
    ''' writes C, which only happens while the dialog is active.
    ''' </summary>
    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        If Not objProgressDlg Is Nothing Then
            '''modified on 18th dec 06 WEB27CANEXPT
            RaiseEvent onReportCollectionCanceled()
            Global.NTFSAuditorCommon.mGlob.isReportCancelled = True
            SetCancel()
        End If
    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                objProgressDlg.lblOverallProcessDescription.Text = strDescription
                objProgressDlg.lblOverallProcessDescription.Refresh()
            End If
        End If
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                objProgressDlg.lblCurrentProcessDescription.Refresh()
            End If
        End If
    End Sub

    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                ' The cached value changes only while active, so a call made before ShowDialog
                ' leaves CancelButtonEnabled untouched.
                blnCancelButtonEnabled = blnEnable
                objProgressDlg.cmdCancel.Enabled = blnEnable
            End If
        End If
    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                blnCancelButtonVisible = blnShow
                objProgressDlg.cmdCancel.Visible = blnShow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the hidden box's window handle as a 32-bit integer, or 0 when no form is assigned or
    ''' the dialog is inactive.
    ''' </summary>
    Public Function GetHiddenTextBoxHWND() As Integer
        GetHiddenTextBoxHWND = 0
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetHiddenTextBoxHWND = objProgressDlg.txtHidden.Handle.ToInt32()
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the rich text box, not the label that SetReportDescription writes to.
    ''' </summary>
    Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.RichTextBox
        GetReportNameIndicatorTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetReportNameIndicatorTextControl = objProgressDlg.txtOverallProcessDescription
            End If
        End If
    End Function
    Public Function GetReportItemIndicatorTextControl() As System.Windows.Forms.RichTextBox
        GetReportItemIndicatorTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetReportItemIndicatorTextControl = objProgressDlg.txtCurrentProcessDescription
            End If
        End If
    End Function
    Public Function GetCancelDialogHWND() As Integer
        GetCancelDialogHWND = 0
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetCancelDialogHWND = objProgressDlg.Handle.ToInt32()
            End If
        End If
    End Function

    Public Function GetCancelButtonHWND() As Integer
        GetCancelButtonHWND = 0
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetCancelButtonHWND = objProgressDlg.cmdCancel.Handle.ToInt32()
            End If
        End If
    End Function

    Public Function GetReportNameIndicatorHWND() As Integer
        GetReportNameIndicatorHWND = 0
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetReportNameIndicatorHWND = objProgressDlg.txtOverallProcessDescription.Handle.ToInt32()
            End If
        End If
    End Function

    Public Function GetReportItemIndicatorHWND() As Integer
        GetReportItemIndicatorHWND = 0
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetReportItemIndicatorHWND = objProgressDlg.txtCurrentProcessDescription.Handle.ToInt32()
            End If
        End If
    End Function

    Public Sub ShowProgressBar(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                mblnProgressBarVisible = blnShow
                objProgressDlg.pbrProgress.Visible = blnShow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marquee animates continuously whatever Value holds; Blocks draws Value against Minimum and
    ''' Maximum.
    ''' </summary>
    Public Sub ShowMarquee(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                If blnShow Then
                    objProgressDlg.pbrProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee
                Else
                    objProgressDlg.pbrProgress.Style = System.Windows.Forms.ProgressBarStyle.Blocks
                End If
            End If
        End If
    End Sub

    Public Function GetHiddenTextBoxText() As String
        GetHiddenTextBoxText = ""
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetHiddenTextBoxText = objProgressDlg.txtHidden.Text
            End If
        End If
        GetHiddenTextBoxText = GetHiddenTextBoxText
    End Function

    Public Sub SetTitle(ByVal strTitle As String)
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                objProgressDlg.Text = strTitle
                objProgressDlg.Refresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the hidden box, then writes C and repaints, so GetHiddenTextBoxText returns "C" after
    ''' a cancel.
    ''' </summary>
    Public Sub SetCancel()
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                objProgressDlg.txtHidden.Clear()
                objProgressDlg.txtHidden.Text = "C"
                objProgressDlg.txtHidden.Refresh()
            End If
        End If
    End Sub

    Public Function GetHiddenItemrTextControl() As System.Windows.Forms.TextBox
        GetHiddenItemrTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If blnProcessingDialogIsActive = True Then
                GetHiddenItemrTextControl = objProgressDlg.txtHidden
            End If
        End If
    End Function


    ''' <summary>
    ''' Example: 37 of 150 gives 3700 / 150 = 24.67, which CInt rounds to 25. The title then reads "
    ''' 25% Completed" and the label reads "Finished 37 of 150".
    ''' </summary>
    Public Sub SetProgress(ByVal lngCompleted As Integer, ByVal lngTotal As Integer)
        Dim intNewPercentComplete As Integer
        Dim strMessage As String
        Dim strPercentComplete As String

        On Error GoTo ErrorHandler

        ' A zero or negative total is skipped, which also avoids dividing by zero; a negative
        ' completed count is skipped as well.
        If lngCompleted >= 0 And lngTotal > 0 Then


            If Not objProgressDlg Is Nothing Then
                If blnProcessingDialogIsActive = True Then

                    ' Widening to Long before multiplying keeps completed * 100 from overflowing
                    ' Integer for large counts.
                    intNewPercentComplete = CInt((CLng(lngCompleted) * 100) / lngTotal)
                    ' The bar holds the raw count, not the percentage, so its Maximum is expected
                    ' to equal lngTotal as set by SetMaxProgressBarValue. A count above Maximum
                    ' raises an error that jumps to the handler and skips the title and label
                    ' updates.
                    objProgressDlg.pbrProgress.Value = lngCompleted

                    ' The title is rewritten only when the whole percentage changes, not on every
                    ' call.
                    If mlngLastPercentComplete <> intNewPercentComplete Then
                        mlngLastPercentComplete = intNewPercentComplete
                        strPercentComplete = Space(1) & intNewPercentComplete & "% Completed"
                        objProgressDlg.Text = strPercentComplete
                    End If

                    strMessage = "Finished " & lngCompleted & " of " & lngTotal
                    objProgressDlg.lblCurrentProcessDescription.Text = strMessage
                    objProgressDlg.lblCurrentProcessDescription.Refresh()

                End If
            End If
        End If

' Normal flow also falls through to this label, and any error ends the update silently.
ErrorHandler:

        Return

    End Sub


    ''' <summary>
    ''' Resets the bar to the range 0 to lngValue with Value at 0. A zero or negative value is
    ''' ignored.
    ''' </summary>
    Public Sub SetMaxProgressBarValue(ByVal lngValue As Integer)

        On Error GoTo ErrorHandler

        If lngValue > 0 Then

            If Not objProgressDlg Is Nothing Then
                If blnProcessingDialogIsActive = True Then

                    objProgressDlg.pbrProgress.Minimum = 0
                    objProgressDlg.pbrProgress.Maximum = lngValue
                    objProgressDlg.pbrProgress.Value = 0

                End If
            End If
        End If

' As in SetProgress, normal flow falls through here and any error ends the call silently.
ErrorHandler:

        Return

    End Sub

End Class
End Namespace
