' Holds a server name, domain name, user name, password and a local flag as plain read/write
' properties, with no validation or other logic.
Option Explicit On 

#Region " NTFSAuditorCommon.DomainUserNameandPasswordInfo "

Public Class DomainUserNameandPasswordInfo

#Region "Local Variables"
    ''' <summary>
    ''' The string fields start as String.Empty, so an unset property reads as an empty string
    ''' rather than Nothing; IsLocal starts as False.
    ''' </summary>
    Private m_ServerName As String = String.Empty
    Private m_DomainName As String = String.Empty
    Private m_UserName As String = String.Empty
    Private m_Password As String = String.Empty
    Private m_isLocal As Boolean = False
#End Region

    Public Property IsLocal() As Boolean
        Get
            Return m_isLocal
        End Get
        Set(ByVal Value As Boolean)
            m_isLocal = Value
        End Set
    End Property
    Public Property ServerName() As String
        Get
            Return m_ServerName
        End Get
        Set(ByVal Value As String)
            m_ServerName = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return m_DomainName
        End Get
        Set(ByVal Value As String)
            m_DomainName = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property

    ''' <summary>
    ''' The password is stored and returned as a plain String, exactly as it was set.
    ''' </summary>
    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property


End Class
#End Region
