' Builds a wizard page that keeps the cleanup settings it is given and decides which wizard
' buttons apply from whether the inherited navigator's previous and next view names are empty.
Imports Pelvera.Office.Application.UI
Imports NTFSAuditorTaskCleaner
Namespace UninstallWizard
Friend Class WelcomeView
    Inherits FormView
    Implements IWizardViewTransition
    ''' <summary>
    ''' Set once by the constructor from the caller's settings.
    ''' </summary>
    Private _cleanupSettings As CleanupSettings
#Region " Windows Form Designer generated code "
    Friend Sub New(ByVal viewName As String, ByVal settings As CleanupSettings)
        MyBase.New(viewName)
        _cleanupSettings = settings
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "IWizardViewTransition Interface"

    ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get
            ' Finish and Next are complementary: an empty next view name, as on a last page,
            ' enables Finish and disables Next.
            Return Navigator.NextViewName = String.Empty
        End Get
    End Property

    ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get
            ' An empty previous view name, as on a first page, disables Back.
            Return Not Navigator.PreviousViewName = String.Empty
        End Get
    End Property

    ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get
            Return Not Navigator.NextViewName = String.Empty
        End Get
    End Property

    ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get
            ' False means Back is taken without validating this page first.
            Return False
        End Get
    End Property

#End Region
End Class
End Namespace
