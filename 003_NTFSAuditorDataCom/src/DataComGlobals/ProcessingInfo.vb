' Wraps a frmProgressDlg form so that data-collection code can show it, move its progress bar, set
' its title and text boxes, and enable or hide its cancel button. The class passes the form's
' cancel click back out as onReportCollectionCanceled. The form must be assigned through
' ProgressDialog before ShowDialog runs. ShowDialog sets gblnValidControl and gives the form a
' back-reference to this object, and it blocks until the form closes. Every update and getter
' checks both the form reference and that flag, so any call made before ShowDialog or after
' CloseDialog quietly does nothing or returns Nothing or 0.
Imports NTFSAuditorDataCom
Namespace Global.DataComGlobals
Friend Class ProcessingInfo

#Region "Fields..."

    ''' <summary>
    ''' CallBackProcedureName returns the same text as a literal rather than reading this constant,
    ''' so renaming the callback means changing both.
    ''' </summary>
    Private Const CALLBACK_PROCEDURE_NAME As String = "PrepareReport"
    ''' <summary>
    ''' True only between ShowDialog and CloseDialog, and it gates every access to the form's
    ''' controls.
    ''' </summary>
    Private gblnValidControl As Boolean

    'call back event to notify the calling dataobject that user has cancelled report preparation           
    Public Event onReportCollectionCanceled()

    'this object holds the progress dialog during data collection/check status
    Private WithEvents objProgressDlg As frmProgressDlg
    Private mblnCancelled As Boolean
    ''' <summary>
    ''' Initialize defaults both cached cancel-button states to True. The property setters below
    ''' change only these cached values. EnableCancelButton and ShowCancelButton change both the
    ''' cached value and the real button.
    ''' </summary>
    Private mblnCancelButtonEnabled As Boolean
    Private mblnCancelButtonVisible As Boolean

    ''' <summary>
    ''' Stored and handed back as given; nothing in this class reads it.
    ''' </summary>
    Private mobjDataCollectorObject As Object
    Private mlngMaxValue As Integer
    Private mblnProgressBarVisible As Boolean
    ''' <summary>
    ''' Starts at 0, so the title is first rewritten only when the computed percentage differs from
    ''' 0; for example, a call for 0 of 50 leaves the title unchanged.
    ''' </summary>
    Private mlngLastPercentage As Integer

#End Region

    Public Sub ShowProgressBar(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                mblnProgressBarVisible = blnShow
                objProgressDlg.prgProgress.Visible = blnShow
            End If
        End If
    End Sub

#Region "wrapper functions..for progress dialog box..."
    ''' <summary>
    ''' Zero or negative maximums are ignored, and the bar is reset to a range of 0 to lngValue
    ''' starting at 0. SetProgress writes the raw completed count as the bar's value, so callers
    ''' pass the same total here. Any error jumps to the end of the method and is dropped.
    ''' </summary>
    Public Sub SetMaxProgressBarValue(ByVal lngValue As Integer)

        On Error GoTo err_handler
        If lngValue <= 0 Then Exit Sub
        If Not objProgressDlg Is Nothing Then
            With objProgressDlg
                If gblnValidControl Then

                    objProgressDlg.prgProgress.Minimum = 0
                    objProgressDlg.prgProgress.Maximum = lngValue
                    objProgressDlg.prgProgress.Value = 0

                End If
            End With
        End If
err_handler:
    End Sub

    Public Sub SetTitle(ByVal strTitle As String)
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                With objProgressDlg
                    .Text = strTitle
                    .Refresh()
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the raw count to the bar and a rounded percentage to the form's title, then writes
    ''' "Finished n of total" to the item text box. Negative counts and zero or negative totals are
    ''' rejected before any division. Any runtime error, such as a value above the bar's Maximum,
    ''' skips the rest of the updates without raising.
    ''' </summary>
    Public Sub SetProgress(ByVal lngCompleted As Integer, ByVal lngTotal As Integer)
        Dim lngPercentage As Integer
        Dim strPercentage As String
        On Error GoTo err_handler

        'asign the values to the progress control only if 
        ' they are greater than 0
        If lngCompleted < 0 Or lngTotal <= 0 Then Exit Sub

        With objProgressDlg
            If Not objProgressDlg Is Nothing Then
                If gblnValidControl Then
                    ' The count is widened to Long before the multiply by 100 so large counts
                    ' don't overflow Integer. The division yields a Double, and CInt rounds halves
                    ' to even: 1 of 3 gives 33, 1 of 8 gives 12 and 3 of 8 gives 38.
                    lngPercentage = CInt((CLng(lngCompleted) * 100) / lngTotal)
                    objProgressDlg.prgProgress.Value = lngCompleted
                    ' The title is rewritten only when the whole-number percentage changes, which
                    ' limits repaints when many items fall in the same percent.
                    If mlngLastPercentage <> lngPercentage Then
                        mlngLastPercentage = lngPercentage
                        strPercentage = CStr(Space(1)) & CStr(lngPercentage) & "% " & CStr("Completed")
                        CType(objProgressDlg, Form).Text = strPercentage
                    End If
                    Dim strFinishedProcessed As String
                    strFinishedProcessed = "Finished " & CStr(lngCompleted) & " of " & CStr(lngTotal)
                    objProgressDlg.txtItemDescription.Text = strFinishedProcessed
                    objProgressDlg.txtItemDescription.Refresh()
                End If
            End If
        End With
err_handler:
    End Sub

    ''' <summary>
    ''' The flag and back-reference are set before the modal call so that code running while the
    ''' form is open can already update it. DoEvents runs after the form has closed and processes
    ''' pending messages.
    ''' </summary>
    Public Sub ShowDialog()
        If Not objProgressDlg Is Nothing Then
            gblnValidControl = True
            objProgressDlg.gProcessingInfo = Me
            objProgressDlg.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Behaves like ShowDialog, but passes the given form as the owner so the dialog stays above
    ''' it.
    ''' </summary>
    Public Sub ShowDialog_WithParent(ByVal parent As System.Windows.Forms.Form)
        If Not objProgressDlg Is Nothing Then

            gblnValidControl = True
            objProgressDlg.gProcessingInfo = Me
            objProgressDlg.ShowDialog(CType(parent, System.Windows.Forms.IWin32Window))
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' The flag is cleared before Close, so updates that arrive during or after closing are
    ''' ignored.
    ''' </summary>
    Public Sub CloseDialog()
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                gblnValidControl = False
                objProgressDlg.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The setter casts to frmProgressDlg, so assigning any other type throws. Because the field is
    ''' WithEvents, assigning the form also connects its OnCancelClicked event to the handler below.
    ''' </summary>
    Public Property ProgressDialog() As Object
        Get
            Return objProgressDlg
        End Get
        Set(ByVal Value As Object)
            objProgressDlg = CType(Value, frmProgressDlg)
        End Set
    End Property

    Public Property DataCollectorObject() As Object
        Get
            Return (mobjDataCollectorObject)
        End Get
        Set(ByVal Value As Object)

            mobjDataCollectorObject = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this records the state only; the button itself changes only through
    ''' EnableCancelButton while the dialog is shown.
    ''' </summary>
    Public Property CancelButtonEnabled() As Boolean
        Get
            Return (mblnCancelButtonEnabled)
        End Get
        Set(ByVal Value As Boolean)
            mblnCancelButtonEnabled = Value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            Return mblnCancelButtonVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnCancelButtonVisible = Value
        End Set
    End Property


    ReadOnly Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = "PrepareReport"
        End Get
    End Property

    ''' <summary>
    ''' Called from New, so every instance starts with the dialog marked not shown and the cancel
    ''' button enabled and visible.
    ''' </summary>
    Private Sub Initialize()
        gblnValidControl = False
        mblnCancelButtonEnabled = True
        mblnCancelButtonVisible = True
    End Sub

#End Region

    Public Sub New()
        'initialize the data needed to display the progressbar and labels
        Initialize()
    End Sub

    ''' <summary>
    ''' The cancel click is only forwarded as onReportCollectionCanceled; the dialog stays open
    ''' until someone calls CloseDialog.
    ''' </summary>
    Private Sub gObjProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        'call back procedure for cancel button on progress dialog

        If Not objProgressDlg Is Nothing Then
            RaiseEvent onReportCollectionCanceled()
        End If

    End Sub

#Region "ProgressDlg Text Control Procedures"

    Public Sub SetReportDescription(ByVal strDescription As String)
        'sets the title of the report to be shown at the top.
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                objProgressDlg.txtReportDescription.Text = strDescription
                objProgressDlg.txtReportDescription.Refresh()
            End If
        End If
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)
        'display the default message when the report starts collecting data
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                objProgressDlg.txtItemDescription.Text = strDescription

                objProgressDlg.txtItemDescription.Refresh()
            End If
        End If
    End Sub

#End Region


#Region "ProgressDlg Control Active/Enable Procedures"

    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        'enables the cancel button on the progress dialog
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                mblnCancelButtonEnabled = blnEnable
                objProgressDlg.cmdCancel.Enabled = blnEnable
            End If
        End If
    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        'shows the cancel button on the progress dialog
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                mblnCancelButtonVisible = blnShow
                objProgressDlg.cmdCancel.Visible = blnShow
            End If
        End If
    End Sub

#End Region

#Region "ProgressDlg Get Handle Functions"
    ''' <summary>
    ''' Returns Nothing unless the dialog is assigned and currently shown, so callers check the
    ''' result before using it.
    ''' </summary>
    Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.RichTextBox

        'returns the object of the rich text box control 
        'so that the client application can directly manipulate the control
        Dim objRichTextBox As System.Windows.Forms.RichTextBox
        objRichTextBox = Nothing
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                objRichTextBox = objProgressDlg.txtReportNameDescription
            End If
        End If
        Return objRichTextBox
    End Function


    Public Function GetReportItemIndicatorTextControl() As System.Windows.Forms.RichTextBox

        'returns the object of the rich text box control 
        'so that the client application can directly manipulate the control
        Dim objRichTextBox As System.Windows.Forms.RichTextBox
        objRichTextBox = Nothing
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                objRichTextBox = objProgressDlg.txtCurrentProcessDescription
            End If
        End If
        Return objRichTextBox
    End Function


    ''' <summary>
    ''' Returns 0 when the dialog isn't assigned or shown; the other handle getters below follow the
    ''' same rule for their controls.
    ''' </summary>
    Public Function GetCancelDialogHWND() As Integer
        Dim dwRetValue As Integer
        dwRetValue = 0
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                dwRetValue = objProgressDlg.Handle.ToInt32()
            End If
        End If
        Return dwRetValue
    End Function

    Public Function GetCancelButtonHWND() As Integer
        Dim dwRetValue As Integer
        dwRetValue = 0
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                dwRetValue = objProgressDlg.cmdCancel.Handle.ToInt32()
            End If
        End If
        Return dwRetValue
    End Function

    Public Function GetReportNameIndicatorHWND() As Integer
        Dim dwRetValue As Integer
        dwRetValue = 0
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                dwRetValue = objProgressDlg.txtReportNameDescription.Handle.ToInt32()
            End If
        End If
        Return dwRetValue
    End Function

    Public Function GetReportItemIndicatorHWND() As Integer
        Dim dwRetValue As Integer
        dwRetValue = 0
        If Not objProgressDlg Is Nothing Then
            If gblnValidControl Then
                dwRetValue = objProgressDlg.txtCurrentProcessDescription.Handle.ToInt32()
            End If
        End If
        Return dwRetValue
    End Function

#End Region

End Class
End Namespace
