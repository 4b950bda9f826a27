' Tells the hosting wizard, through IWizardViewTransition, how this page may be left: back, cancel
' and next are offered, finish is not, and going back skips validation. Each property returns a
' constant, so these choices stay fixed.
Imports Pelvera.Office.Application.UI

Namespace NTFSAUDITOR
Public Class ArchiveComparedSelect
    Implements IWizardViewTransition

    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

    Public Sub New(ByVal viewname As String)
        ' The view name goes to the base constructor first, so the base is set up before
        ' InitializeComponent builds the controls.
        MyBase.New(viewname)
        InitializeComponent()
    End Sub
End Class
End Namespace
