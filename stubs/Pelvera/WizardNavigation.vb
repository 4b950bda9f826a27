' Stand-in for the maker's wizard framework in Pelvera.Office.Application.UI (not served by any
' registry): FormView (a wizard page), NavigatorBase (hosts the pages in a Panel and walks them),
' IWizardViewTransition and ViewActivatedEventArgs. Written from the callers in 001, 004 and 007.
Imports System.Windows.Forms

Namespace Pelvera.Office.Application.UI

    ''' <summary>What a page allows: the host enables its Back/Next/Finish/Cancel buttons from it.</summary>
    Public Interface IWizardViewTransition
        ReadOnly Property SupportsNext() As Boolean
        ReadOnly Property SupportsBack() As Boolean
        ReadOnly Property SupportsFinish() As Boolean
        ReadOnly Property SupportsCancel() As Boolean
        ReadOnly Property ValidateOnBack() As Boolean
    End Interface

    ''' <summary>One page of a wizard: a UserControl the navigator docks into its panel.</summary>
    Public Class FormView
        Inherits UserControl

        Private _navigator As NavigatorBase

        ''' <summary>The page's error provider (pages' designers initialise it).</summary>
        Protected Friend FormViewError As ErrorProvider

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal viewName As String)
            MyBase.New()
            Me.ViewName = viewName
            FormViewError = New ErrorProvider(Me)
        End Sub

        Public Property ViewName As String
        Public Property Title As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property IsDirty As Boolean

        Public Property Navigator() As NavigatorBase
            Get
                Return _navigator
            End Get
            Friend Set(ByVal value As NavigatorBase)
                _navigator = value
            End Set
        End Property

        ''' <summary>Called once, when the navigator creates the page.</summary>
        Public Overridable Shadows Sub Load()
        End Sub

        ''' <summary>Called each time the page becomes the current one.</summary>
        Public Overridable Sub Activate()
        End Sub

        ''' <summary>Called each time the navigator leaves the page.</summary>
        Public Overridable Sub Deactivate()
        End Sub

        ''' <summary>False keeps the wizard on this page.</summary>
        Public Overloads Overridable Function Validate() As Boolean
            Return True
        End Function

        Public Overridable Sub Save()
            IsDirty = False
        End Sub
    End Class

    Public Class ViewActivatedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal view As FormView, ByVal currentStep As Integer, ByVal maxStep As Integer)
            Me.View = view
            Me.CurrentStep = currentStep
            Me.MaxStep = maxStep
        End Sub

        Public ReadOnly Property View As FormView
        ''' <summary>Zero-based index of the page.</summary>
        Public ReadOnly Property CurrentStep As Integer
        ''' <summary>Zero-based index of the last page.</summary>
        Public ReadOnly Property MaxStep As Integer
    End Class

    ''' <summary>
    ''' Walks the page names in ViewSequence (filled by Initialize), creating each page through
    ''' CreateFormView on first visit and showing it docked in the container panel.
    ''' Navigate takes "next", "back", "finish" or "cancel" and returns False when the page refuses.
    ''' </summary>
    Public MustInherit Class NavigatorBase

        Private ReadOnly _container As Panel
        Private ReadOnly _sequence As New LinkedList(Of String)
        Private ReadOnly _views As New Dictionary(Of String, FormView)
        Private _current As LinkedListNode(Of String)

        Public Event ViewActivated(ByVal sender As Object, ByVal e As ViewActivatedEventArgs)

        Protected Sub New(ByVal containerPanel As Panel)
            _container = containerPanel
        End Sub

        ''' <summary>When True the first page is a welcome page and is not counted as a step.</summary>
        Public Property IsWelcomeViewAttached As Boolean

        Protected ReadOnly Property ViewSequence() As LinkedList(Of String)
            Get
                Return _sequence
            End Get
        End Property

        Protected MustOverride Function CreateFormView(ByVal viewName As String) As FormView

        ''' <summary>Fills ViewSequence.</summary>
        Protected MustOverride Sub Initialize()

        Public ReadOnly Property CurrentView() As FormView
            Get
                If _current Is Nothing Then Return Nothing
                Return GetView(_current.Value)
            End Get
        End Property

        Public ReadOnly Property NextViewName() As String
            Get
                If _current Is Nothing OrElse _current.Next Is Nothing Then Return String.Empty
                Return _current.Next.Value
            End Get
        End Property

        Public ReadOnly Property PreviousViewName() As String
            Get
                If _current Is Nothing OrElse _current.Previous Is Nothing Then Return String.Empty
                Return _current.Previous.Value
            End Get
        End Property

        Public Sub StartNavigation()
            _sequence.Clear()
            Initialize()
            If _sequence.Count > 0 Then ShowView(_sequence.First)
        End Sub

        Public Function Navigate(ByVal action As String) As Boolean
            Dim view As FormView = CurrentView
            If view Is Nothing Then Return False
            Dim transition As IWizardViewTransition = TryCast(view, IWizardViewTransition)
            Select Case action.ToLowerInvariant()
                Case "next"
                    If _current.Next Is Nothing OrElse Not view.Validate() Then Return False
                    view.Save()
                    view.Deactivate()
                    ShowView(_current.Next)
                Case "back"
                    If _current.Previous Is Nothing Then Return False
                    If transition IsNot Nothing AndAlso transition.ValidateOnBack AndAlso Not view.Validate() Then Return False
                    view.Deactivate()
                    ShowView(_current.Previous)
                Case "finish"
                    If Not view.Validate() Then Return False
                    view.Save()
                    view.Deactivate()
                Case "cancel"
                    view.Deactivate()
                Case Else
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>A page whose Supports* answers changed asks the host to read them again.</summary>
        Public Sub SendInvalidateRequest(ByVal view As FormView)
            If view IsNot Nothing AndAlso view Is CurrentView Then RaiseActivated(view)
        End Sub

        Private Function GetView(ByVal name As String) As FormView
            Dim view As FormView = Nothing
            If Not _views.TryGetValue(name, view) Then
                view = CreateFormView(name)
                If view Is Nothing Then Return Nothing
                view.Navigator = Me
                view.Dock = DockStyle.Fill
                view.Visible = False
                _container.Controls.Add(view)
                _views.Add(name, view)
                view.Load()
            End If
            Return view
        End Function

        Private Sub ShowView(ByVal node As LinkedListNode(Of String))
            Dim view As FormView = GetView(node.Value)
            If view Is Nothing Then Return
            Dim previous As FormView = CurrentView
            _current = node
            If previous IsNot Nothing AndAlso previous IsNot view Then previous.Visible = False
            view.Visible = True
            view.BringToFront()
            view.Activate()
            RaiseActivated(view)
        End Sub

        Private Sub RaiseActivated(ByVal view As FormView)
            Dim index As Integer = 0
            Dim node As LinkedListNode(Of String) = _sequence.First
            While node IsNot Nothing AndAlso node IsNot _current
                index += 1
                node = node.Next
            End While
            Dim offset As Integer = If(IsWelcomeViewAttached, 1, 0)
            RaiseEvent ViewActivated(Me, New ViewActivatedEventArgs(view, Math.Max(index - offset, 0), Math.Max(_sequence.Count - 1 - offset, 0)))
        End Sub
    End Class

End Namespace
