' Defines an export wizard whose only view is account selection; CreateFormView builds that view
' from its name and hands it the user profile info given at construction.
Imports Pelvera.Office.Application.UI
Namespace NTFSAuditorDomainScanner
''' <summary>
''' Intializes the formview_namager and addd the formviey one by one to the list
''' </summary>
Public Class ExportWizardNavigator
    Inherits NavigatorBase
    Dim strCurrentView As String

    Dim strPreviousView As String
    Private objUserProfile As UserProfile

    Private _objUserProfInfo As UserProfileInfo

    Public Sub New(ByVal containerPanel As System.Windows.Forms.Panel, ByVal objUserInfo As UserProfileInfo)
        MyBase.New(containerPanel)
        MyBase.IsWelcomeViewAttached = True
        ' CreateFormView later passes this object to each AccountSelection view it creates.
        _objUserProfInfo = objUserInfo
    End Sub

    Public Property UserProfInfoObject() As UserProfileInfo
        Get
            Return _objUserProfInfo
        End Get
        Set(ByVal Value As UserProfileInfo)
            _objUserProfInfo = Value
        End Set
    End Property

    Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
        Dim objFormView As FormView = Nothing
        ' Any name other than AccountSelection leaves objFormView as Nothing, which is returned.
        Select Case viewName
            Case "AccountSelection"
                objFormView = New AccountSelection(viewName, Me.UserProfInfoObject)
        End Select
        Return objFormView
    End Function
    Protected Overrides Sub Initialize()
        ' This name must match the Case label in CreateFormView, or no view is created for it.
        ViewSequence.AddLast("AccountSelection")
    End Sub

End Class
End Namespace
