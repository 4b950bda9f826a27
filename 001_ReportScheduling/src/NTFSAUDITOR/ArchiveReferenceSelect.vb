' Tells the wizard host which navigation buttons this view offers through IWizardViewTransition:
' Back, Next and Cancel are allowed and Finish is not, so the view is an intermediate step. The
' constructor passes the view name to the base class before InitializeComponent builds the
' designer controls.
Imports Pelvera.Office.Application.UI
Imports NTFSAuditorDomainScanner
Imports Pelvera.Office.Application
Namespace NTFSAUDITOR
Partial Public Class ArchiveReferenceSelect
    Implements IWizardViewTransition

    Public Sub New(ByVal viewname As String)
        MyBase.New(viewname)
        InitializeComponent()
    End Sub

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

    ''' <summary>
    ''' With no Return statement, this getter yields Boolean's default value, False.
    ''' </summary>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get
        End Get
    End Property

End Class
End Namespace
