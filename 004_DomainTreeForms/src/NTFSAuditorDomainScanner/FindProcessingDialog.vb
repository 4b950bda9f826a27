' Wraps frmFindProgressDialog so a caller can configure a modal progress window, show it, update
' its labels and Cancel button while work runs, and learn when the user cancels. The caller must
' set ProgressDialog and DataCollectorObject before ShowDialog, which passes this object to the
' form as gProcessingInfo, applies caption and size, and blocks until the form closes.
' mblnDialogVisiblity is the shared gate: it is set just before the form is shown and cleared by
' CloseDialog, and the update methods touch the form only while it is set. The form's
' OnCancelClicked is relayed as onReportCollectionCanceled.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms

Namespace NTFSAuditorDomainScanner
Public Class FindProcessingDialog

#Region "Private Variables"

    Private mstrCallBackProcedure As String
    ''' <summary>
    ''' True from ShowDialog until CloseDialog; every method that touches the form checks it.
    ''' </summary>
    Private mblnDialogVisiblity As Boolean
    ''' <summary>
    ''' Raised when the form's Cancel is clicked; FindData handles it to stop its scan.
    ''' </summary>
    Public Event onReportCollectionCanceled()

    Private WithEvents objProgressDlg As frmFindProgressDialog

    Private mblncmdCancelEnabled As Boolean
    Private mblnShowCancel As Boolean

    Private mobjDataFetcher As FindData

    Private mstrCaption As String

    Private mblnCurrentProgressLabelVisible As Boolean

    ''' <summary>
    ''' Zero, the constructor's value, keeps the form's own size, since ShowDialog applies only
    ''' positive values; FindData sets 228 by 118.
    ''' </summary>
    Private mintDialogWidth As Short
    Private mintDialogHeight As Short

#End Region

#Region "Public Properties"

    Public Property CurrentProgressLabelVisible() As Boolean
        Get
            Return mblnCurrentProgressLabelVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnCurrentProgressLabelVisible = Value
        End Set
    End Property

    Public Property DialogWidth() As Short
        Get
            Return mintDialogWidth
        End Get
        Set(ByVal value As Short)
            mintDialogWidth = value
        End Set
    End Property

    Public Property DialogHeight() As Short
        Get
            Return mintDialogHeight
        End Get
        Set(ByVal value As Short)
            mintDialogHeight = value
        End Set
    End Property

    Public Property DialogCaption() As String
        Get
            Return mstrCaption
        End Get
        Set(ByVal value As String)
            mstrCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Declared as Object, but the setter casts to frmFindProgressDialog, so any other type throws
    ''' InvalidCastException. Assigning also moves the WithEvents cancel handler to the new form.
    ''' </summary>
    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal Value As Object)
            objProgressDlg = CType(Value, frmFindProgressDialog)
        End Set
    End Property

    Public Property DataCollectorObject() As FindData
        Get
            DataCollectorObject = mobjDataFetcher
        End Get
        Set(ByVal Value As FindData)
            mobjDataFetcher = CType(Value, FindData)
        End Set
    End Property

    ''' <summary>
    ''' Stored flag only; ShowDialog does not apply it to the form, whereas EnableCancelButton
    ''' updates both this flag and the button.
    ''' </summary>
    Public Property CancelButtonEnabled() As Boolean
        Get
            CancelButtonEnabled = mblncmdCancelEnabled
        End Get
        Set(ByVal Value As Boolean)
            mblncmdCancelEnabled = Value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            CancelButtonVisible = mblnShowCancel
        End Get
        Set(ByVal Value As Boolean)
            mblnShowCancel = Value
        End Set
    End Property

    Public Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = mstrCallBackProcedure
        End Get
        Set(ByVal Value As String)
            mstrCallBackProcedure = Value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Sub ShowDialog()

        ' With no form set, the call does nothing; with no DataCollectorObject, a message box
        ' appears and the form is not shown.
        If Not (objProgressDlg Is Nothing) Then

            If (Not (mobjDataFetcher Is Nothing)) = True Then

                ' Set before the modal call so that description updates made while the form is
                ' open reach its labels.
                mblnDialogVisiblity = True

                objProgressDlg.gProcessingInfo = Me
                ' A caption set to Nothing keeps the form's own title.
                If Not IsNothing(mstrCaption) Then

                    objProgressDlg.Text = mstrCaption
                End If
                If mintDialogWidth > 0 Then

                    objProgressDlg.Width = mintDialogWidth
                End If

                If mintDialogHeight > 0 Then

                    objProgressDlg.Height = mintDialogHeight
                End If

                ' Modal: control returns here only after the form closes, for example through
                ' CloseDialog.
                objProgressDlg.ShowDialog()
                'DoEvents

                Application.DoEvents()
            Else
                MsgBox("DataCollectorObject property not set.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing the flag before Close makes a second call a no-op and keeps later label and button
    ''' updates away from the closed form.
    ''' </summary>
    Public Sub CloseDialog()
        If Not (objProgressDlg Is Nothing) Then
            If (mblnDialogVisiblity = True) Then
                'remove form from screen
                mblnDialogVisiblity = False
                objProgressDlg.Close()
            End If
        End If
    End Sub

#End Region

#Region "Constructor"

    Public Sub New()
        mblnDialogVisiblity = False
        mblncmdCancelEnabled = True
        mblnShowCancel = True
        mstrCaption = String.Empty
        mintDialogHeight = 0
        mintDialogWidth = 0
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Relays the form's Cancel click to subscribers of onReportCollectionCanceled.
    ''' </summary>
    Private Sub ProgressDialogCanceled() Handles objProgressDlg.OnCancelClicked

        If Not (objProgressDlg Is Nothing) Then
            RaiseEvent onReportCollectionCanceled()
        End If
    End Sub

#End Region

#Region "Public Methods"

    Public Sub SetReportDescription(ByVal strDescription As String)

        If Not (objProgressDlg Is Nothing) Then

            If (mblnDialogVisiblity = True) Then
                objProgressDlg.lblOverallProcessDescription.Text = strDescription
                ' Refresh repaints the label at once, because the caller may be busy on the UI
                ' thread and pump messages only now and then.
                objProgressDlg.lblOverallProcessDescription.Refresh()
            End If
        End If
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)

        If Not (objProgressDlg Is Nothing) Then

            If (mblnDialogVisiblity = True) Then
                objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                objProgressDlg.lblCurrentProcessDescription.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignored while the dialog is not shown; otherwise it keeps the stored flag and the button in
    ''' step.
    ''' </summary>
    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)

        If Not (objProgressDlg Is Nothing) Then

            If (mblnDialogVisiblity = True) Then
                mblncmdCancelEnabled = blnEnable
                objProgressDlg.cmdCancel.Enabled = blnEnable
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same rule as EnableCancelButton, for the button's visibility.
    ''' </summary>
    Public Sub ShowCancelButton(ByVal blnShow As Boolean)

        If Not (objProgressDlg Is Nothing) Then

            If (mblnDialogVisiblity = True) Then
                mblnShowCancel = blnShow
                objProgressDlg.cmdCancel.Visible = blnShow
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
