' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString (VB6 compatibility library,
' not shipped with Mono): VB6's String * n. It starts as n NUL characters; a value set is cut or
' padded with spaces to n characters.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class FixedLengthString
        Private ReadOnly m_Length As Integer
        Private m_Value As String

        Public Sub New(ByVal MaxChars As Integer)
            m_Length = MaxChars
            m_Value = New String(ChrW(0), MaxChars)
        End Sub

        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                m_Value = If(value.Length >= m_Length, value.Substring(0, m_Length), value.PadRight(m_Length))
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_Value
        End Function
    End Class

End Namespace
