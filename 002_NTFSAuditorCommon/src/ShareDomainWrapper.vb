' Pairs a domain name with a share path as two plain read-write properties with no validation;
' both start as Nothing.
Option Explicit On

Public Class ShareDomainWrapper
    Dim m_DomainName As String
    Dim m_SharePath As String

    Public Property DomainName() As String
        Get
            Return Me.m_DomainName

        End Get
        Set(ByVal Value As String)
            Me.m_DomainName = Value

        End Set
    End Property
    Public Property SharePath() As String
        Get
            Return Me.m_SharePath

        End Get
        Set(ByVal Value As String)
            Me.m_SharePath = Value

        End Set
    End Property
End Class
