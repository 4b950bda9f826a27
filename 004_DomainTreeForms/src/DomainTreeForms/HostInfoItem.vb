' Holds one resolved host entry: IP address, host name, domain name, and the error number and
' message of its resolution. EntryImportForm reads these properties for each enumerated item and
' treats ErrorNumber 0 as success.
Namespace DomainTreeForms
Class HostInfoItem

    Private mstrDomainName As String
    Private mstrHostName As String
    Private mstrNetBIOSName As String
    Private mintErrorNumber As Integer
    Private mstrErrorMessage As String
    Private mstrIPAddress As String

    Public Property DomainName() As String
        Get
            DomainName = mstrDomainName
        End Get
        Set(Key As String)
            mstrDomainName = Key
        End Set
    End Property

    Public Property HostName() As String
        Get
            HostName = mstrHostName
        End Get
        Set(Key As String)
            mstrHostName = Key
        End Set
    End Property

    Public Property ErrorNumber() As Integer
        Get
            ErrorNumber = mintErrorNumber
        End Get
        Set(Key As Integer)
            mintErrorNumber = Key
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(Key As String)
            mstrErrorMessage = Key
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            IPAddress = mstrIPAddress
        End Get
        Set(Key As String)
            mstrIPAddress = Key
        End Set
    End Property

    ''' <summary>
    ''' A new item starts with ErrorNumber 0 and a null error message, so it reads as resolved until
    ''' an error is set; the name and address fields stay Nothing until assigned.
    ''' </summary>
    Private Sub InitializeMembers()
        mintErrorNumber = 0
        mstrErrorMessage = vbNullString

    End Sub

    Public Sub New()
        'initialize default member values
        InitializeMembers()

    End Sub
End Class
End Namespace
