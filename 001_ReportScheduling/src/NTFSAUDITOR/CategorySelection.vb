' Tells the wizard host which navigation buttons this view offers: Next and Cancel are on, while
' Back and Finish are off. Two constructors are provided: one takes no arguments, and the other
' passes a view name to the base class before InitializeComponent builds the controls.
Imports Pelvera.Office.Application.UI
Namespace NTFSAUDITOR
Partial Public Class CategorySelection
    Implements IWizardViewTransition

    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get
            Return False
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

    ''' <summary>
    ''' With no Return statement, this getter yields Boolean's default value, False.
    ''' </summary>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get
        End Get
    End Property

    ''' <summary>
    ''' Implicitly calls the base class's parameterless constructor, so no view name reaches the
    ''' base.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal viewname As String)

        MyBase.New(viewname)

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
End Namespace
