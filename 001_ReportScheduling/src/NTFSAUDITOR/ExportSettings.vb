' Declares a wizard step view that tells the host wizard, through its IWizardViewTransition
' properties, to offer Next, Back and Cancel but not Finish, so the wizard cannot be completed
' from this step. The constructor passes the view name to the FormView base and then builds the
' designer controls.
Namespace NTFSAUDITOR
Public Class ExportSettings : Inherits Pelvera.Office.Application.UI.FormView : Implements Pelvera.Office.Application.UI.IWizardViewTransition

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' MyBase.New must come first in a VB constructor, so the base view holds its name before
    ''' InitializeComponent creates the controls.
    ''' </summary>
    Public Sub New(ByVal viewname As String)
        MyBase.New(viewname)
        InitializeComponent()
    End Sub

#End Region

  ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsNext
    Get
      Return True
    End Get
  End Property

  ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsBack
    Get
      Return True
    End Get
  End Property

  ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsFinish
    Get
      Return False
    End Get
  End Property

  ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsCancel
    Get
      Return True
    End Get
  End Property

  ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.ValidateOnBack
    Get
    End Get
  End Property

End Class
End Namespace
