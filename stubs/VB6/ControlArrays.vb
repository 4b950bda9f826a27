' Stand-in for the control arrays of Microsoft.VisualBasic.Compatibility.VB6 (ButtonArray,
' GroupBoxArray, RadioButtonArray; VB6 compatibility library, not shipped with Mono). The designer
' makes one per VB6 control array, gives each control its index with SetIndex; the form reads
' array(index), Count, UBound, GetIndex(sender), and handles the event that any member raises.
Imports System.ComponentModel

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public MustInherit Class BaseControlArray
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly m_Controls As New SortedDictionary(Of Short, Control)

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Public Sub SetIndex(ByVal o As Control, ByVal Index As Short)
            If m_Controls.ContainsValue(o) Then m_Controls.Remove(GetIndex(o)) Else HookUpEvents(o)
            m_Controls(Index) = o
        End Sub

        Public Function GetIndex(ByVal o As Control) As Short
            For Each entry As KeyValuePair(Of Short, Control) In m_Controls
                If entry.Value Is o Then Return entry.Key
            Next
            Return -1
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Controls.Count
            End Get
        End Property

        Public Function UBound() As Short
            If m_Controls.Count = 0 Then Return -1
            Return m_Controls.Keys.Max()
        End Function

        Protected Function BaseGetItem(ByVal Index As Short) As Control
            Return m_Controls(Index)
        End Function

        Protected MustOverride Sub HookUpEvents(ByVal o As Control)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ButtonArray
        Inherits BaseControlArray

        ''' <summary>
        ''' This stub relays only the buttons' Click. The compatibility library's ButtonArray also
        ''' raises its buttons' other events, such as Enter, KeyDown or MouseDown.
        ''' </summary>
        Public Event Click As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Short) As Button
            Get
                Return DirectCast(BaseGetItem(Index), Button)
            End Get
        End Property

        Protected Overrides Sub HookUpEvents(ByVal o As Control)
            AddHandler o.Click, Sub(sender, e) RaiseEvent Click(sender, e)
        End Sub
    End Class

    Public Class GroupBoxArray
        Inherits BaseControlArray

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Short) As GroupBox
            Get
                Return DirectCast(BaseGetItem(Index), GroupBox)
            End Get
        End Property

        ''' <summary>
        ''' No events are hooked here, so nothing a group box raises reaches the array. The
        ''' library's GroupBoxArray relays its members' events.
        ''' </summary>
        Protected Overrides Sub HookUpEvents(ByVal o As Control)
        End Sub
    End Class

    Public Class RadioButtonArray
        Inherits BaseControlArray

        ''' <summary>
        ''' CheckedChanged is the only event relayed here, unlike the library's RadioButtonArray,
        ''' which also raises events such as Click and Enter.
        ''' </summary>
        Public Event CheckedChanged As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Short) As RadioButton
            Get
                Return DirectCast(BaseGetItem(Index), RadioButton)
            End Get
        End Property

        Protected Overrides Sub HookUpEvents(ByVal o As Control)
            AddHandler DirectCast(o, RadioButton).CheckedChanged, Sub(sender, e) RaiseEvent CheckedChanged(sender, e)
        End Sub
    End Class

End Namespace
