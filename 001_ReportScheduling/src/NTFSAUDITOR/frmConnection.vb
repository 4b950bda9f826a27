Namespace NTFSAUDITOR
#Region "Connection-Selection Information Object"
''' <summary>
''' Holds connection choices as plain properties with no validation. UserName starts empty, while
''' DomainName starts as Nothing.
''' </summary>
Public Class ConnectionSelInfo
    ''' <summary>
    ''' Assigning Nothing through UserName replaces the empty-string start, so callers still have to
    ''' handle Nothing once the setter has been used.
    ''' </summary>
    Private m_UserName As String = String.Empty
    Private m_Connect As Boolean = False
    ''' <summary>
    ''' SelectDomain, EnterDomainName and StoreApplet have no initializer, so they begin False.
    ''' Nothing here stops both domain flags from being True at the same time.
    ''' </summary>
    Private m_SelectDomain As Boolean
    Private m_EnterDomainName As Boolean
    Private m_StoreApplet As Boolean
    ''' <summary>
    ''' OperationMode begins at 0 and stores any Integer unchecked, so the meaning of each value
    ''' rests with the code that reads it.
    ''' </summary>
    Private m_OperationMode As Integer
    Private m_DomainName As String
#Region "Public Properties"


    ''' <summary>
    ''' The value is stored and returned exactly as given, with no trimming or check, so Nothing, an
    ''' empty string and any text all pass through.
    ''' </summary>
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
    Public Property SelectDomain() As Boolean
        Get
            Return m_SelectDomain
        End Get
        Set(ByVal Value As Boolean)
            m_SelectDomain = Value
        End Set
    End Property
    Public Property EnterDomainName() As Boolean
        Get
            Return m_EnterDomainName
        End Get
        Set(ByVal Value As Boolean)
            m_EnterDomainName = Value
        End Set
    End Property
    Public Property StoreApplet() As Boolean
        Get
            Return m_StoreApplet
        End Get
        Set(ByVal Value As Boolean)
            m_StoreApplet = Value
        End Set
    End Property
    Public Property OperationMode() As Integer
        Get
            Return m_OperationMode
        End Get
        Set(ByVal Value As Integer)
            m_OperationMode = Value
        End Set
    End Property
    ''' <summary>
    ''' A new instance reads False, the same as the Boolean default, until a caller sets Connect to
    ''' True.
    ''' </summary>
    Public Property Connect() As Boolean
        Get
            Return m_Connect
        End Get
        Set(ByVal Value As Boolean)
            m_Connect = Value
        End Set
    End Property

#End Region

End Class
#End Region
''' <summary>
''' Forest connection choices. DCName and UserName start as empty strings rather than Nothing.
''' </summary>
Public Class ForestConnectSelInfo
    Private m_DCName As String = String.Empty
    Private m_UserName As String = String.Empty
    ''' <summary>
    ''' StoreApplet and OperationMode start at the language defaults, False and 0.
    ''' </summary>
    Private m_StoreApplet As Boolean
    Private m_OperationMode As Integer
    Private m_Connect As Boolean = False
#Region "Public Properties"

    ''' <summary>
    ''' Any string is accepted. Setting Nothing here replaces the empty-string start.
    ''' </summary>
    Public Property DCName() As String
        Get
            Return m_DCName
        End Get
        Set(ByVal Value As String)
            m_DCName = Value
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
    Public Property StoreApplet() As Boolean
        Get
            Return m_StoreApplet
        End Get
        Set(ByVal Value As Boolean)
            m_StoreApplet = Value
        End Set
    End Property
    ''' <summary>
    ''' Any Integer is stored as given. This value is separate from ConnectionSelInfo.OperationMode,
    ''' and nothing links the two.
    ''' </summary>
    Public Property OperationMode() As Integer
        Get
            Return m_OperationMode
        End Get
        Set(ByVal Value As Integer)
            m_OperationMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Connect stays False on a new instance until a caller sets it.
    ''' </summary>
    Public Property Connect() As Boolean
        Get
            Return m_Connect
        End Get
        Set(ByVal Value As Boolean)
            m_Connect = Value
        End Set
    End Property
#End Region
End Class
End Namespace
