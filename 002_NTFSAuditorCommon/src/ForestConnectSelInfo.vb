Option Explicit On

#Region " NTFSAuditorCommon.ForestConnectSelInfo "
''' <summary>
''' Holds the choices from the forest connection dialog. DCName and UserName start as empty strings.
''' StoreApplet, OperationMode and Connect start as False or 0.
''' </summary>
Public Class ForestConnectSelInfo

#Region "Local Variables"
    ''' <summary>
    ''' Both setters store Nothing as given, so the empty-string starting values hold only until a
    ''' caller assigns Nothing.
    ''' </summary>
    Private m_DCName As String = String.Empty
    Private m_UserName As String = String.Empty
    Private m_Connect As Boolean = False
#End Region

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

    ''' <summary>
    ''' StoreApplet and Connect are independent flags, and setting one never changes the other.
    ''' </summary>
    Public Property StoreApplet() As Boolean
        Get
            Return m_StoreApplet
        End Get
        Set(ByVal Value As Boolean)
            m_StoreApplet = Value
        End Set
    End Property

    ''' <summary>
    ''' OperationMode takes any Integer with no range check. Its meaning is left to the callers that
    ''' read it.
    ''' </summary>
    Public Property OperationMode() As Integer
        Get
            Return m_OperationMode
        End Get
        Set(ByVal Value As Integer)
            m_OperationMode = Value
        End Set
    End Property


    Public Property Connect() As Boolean
        Get
            Return m_Connect
        End Get
        Set(ByVal Value As Boolean)
            m_Connect = Value
        End Set
    End Property
#Region "Local Variables"
    ''' <summary>
    ''' These fields have no initializers, so they start at False and 0. This class has no
    ''' domain-name or domain-selection fields.
    ''' </summary>
    Private m_StoreApplet As Boolean
    Private m_OperationMode As Integer
#End Region

End Class
#End Region
