Imports Pelvera.Office.Application.UI
Imports NTFSAuditorTaskCleaner
Namespace UninstallWizard
''' <summary>
''' The wizard's main form: hosts WelcomeView -> CleanupOptionsView -> CleanupView through its
''' navigator, enables Back/Next/Finish/Cancel from the current page, starts the cleanup on
''' Finish and, as CleanupView's process manager, closes when the cleanup has ended.
''' </summary>
Friend Class CleanupUninstallWizard
    Implements UninstallWizard.Core.IFinishable

    ''' <summary>
    ''' The same settings object goes to the navigator and from there to every view it builds, and
    ''' Finish later reads UninstallProduct from it.
    ''' </summary>
    Private ReadOnly _settings As New CleanupSettings
    Private WithEvents _navigator As CleanupNavigator

    Public Sub New()
        InitializeComponent()
        _navigator = New CleanupNavigator(Me.ViewPanel, _settings, Me)
        _navigator.IsWelcomeViewAttached = True
    End Sub

    Private Sub OnLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _navigator.StartNavigation()
    End Sub

    Private Sub OnViewActivated(ByVal sender As Object, ByVal e As ViewActivatedEventArgs) Handles _navigator.ViewActivated
        TitleLabel.Text = e.View.Title
        DescriptionLabel.Text = e.View.Description
        ' A view that does not implement IWizardViewTransition leaves all four buttons as the
        ' previous view set them.
        Dim transition As IWizardViewTransition = TryCast(e.View, IWizardViewTransition)
        If transition IsNot Nothing Then
            BackButton.Enabled = transition.SupportsBack
            NextButton.Enabled = transition.SupportsNext
            FinishButton.Enabled = transition.SupportsFinish
            CancelWizardButton.Enabled = transition.SupportsCancel
        End If
    End Sub

    Private Sub OnBackClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackButton.Click
        _navigator.Navigate("back")
    End Sub

    Private Sub OnNextClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
        _navigator.Navigate("next")
    End Sub

    Private Sub OnFinishClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        Dim cleanup As CleanupView = TryCast(_navigator.CurrentView, CleanupView)
        ' Start runs only when the current page is the CleanupView and the navigator accepts the
        ' "finish" step; for the other buttons the Boolean that Navigate returns is not checked.
        If cleanup IsNot Nothing AndAlso _navigator.Navigate("finish") Then cleanup.Start()
    End Sub

    Private Sub OnCancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelWizardButton.Click
        _navigator.Navigate("cancel")
        ' The form closes whatever Navigate returns for "cancel", and closing this way never sets
        ' _uninstallRequested, unlike Finish.
        Me.Close()
    End Sub

    ''' <summary>Called by CleanupView when its cleanup thread ends: hands the uninstall request to the application's shutdown step and closes.</summary>
    Friend Sub Finish() Implements UninstallWizard.Core.IFinishable.Finish
        ' The cleanup thread may call this, so the call is re-run on the form's UI thread through
        ' Invoke, which waits until it has been handled there.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf Finish))
            Return
        End If
        ' The flag is set before Close, so it already holds when the form's closing handlers and
        ' anything after them run.
        My.Application._uninstallRequested = _settings.UninstallProduct
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fixes the page order and builds each page when asked for it, handing each page the shared
    ''' settings and handing the CleanupView the form as its process manager.
    ''' </summary>
    Private Class CleanupNavigator
        Inherits NavigatorBase

        Private ReadOnly _settings As CleanupSettings
        Private ReadOnly _processManager As UninstallWizard.Core.IFinishable

        Public Sub New(ByVal containerPanel As Panel, ByVal settings As CleanupSettings, ByVal processManager As UninstallWizard.Core.IFinishable)
            MyBase.New(containerPanel)
            _settings = settings
            _processManager = processManager
        End Sub

        Protected Overrides Sub Initialize()
            ' The order of these names is the Back/Next order, and each name must match a Case in
            ' CreateFormView.
            ViewSequence.AddLast("WelcomeView")
            ViewSequence.AddLast("CleanupOptionsView")
            ViewSequence.AddLast("CleanupView")
        End Sub

        Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
            Select Case viewName
                Case "WelcomeView" : Return New WelcomeView(viewName, _settings)
                Case "CleanupOptionsView" : Return New CleanupOptionsView(viewName, _settings)
                Case "CleanupView" : Return New CleanupView(viewName, _settings, _processManager)
            End Select
            ' Any other name gives Nothing, so a name added in Initialize also needs a Case here.
            Return Nothing
        End Function
    End Class
End Class
End Namespace
