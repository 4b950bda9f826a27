Namespace ReportScheduling
'*****************************************************************************************************
'Object Name     :   DomainDialogInfo
'Function        :   This object is used to hold important information for connection dialogs.
'Parameters      :   A string for domain name entered by end user,Boolean value to check whether the End User has pressed the cancel button or not.Initialize function to initialize the object's variables.
'*****************************************************************************************************

Friend Class DomainDialogInfo
    Private m_DomainName As String
    Private m_IsDialogCanceled As Boolean

    Public Property DomainName() As String
        Get
            Return m_DomainName
        End Get
        Set(ByVal Value As String)
            m_DomainName = Value
        End Set
    End Property

    Public Property IsDialogCanceled() As Boolean
        Get
            Return m_IsDialogCanceled
        End Get
        Set(ByVal Value As Boolean)
            m_IsDialogCanceled = Value
        End Set
    End Property

    ''' <summary>
    ''' Restores the state of a new instance: no domain name and not cancelled, so one object can be
    ''' reused between dialog showings.
    ''' </summary>
    Public Sub Initialize()
        m_DomainName = Nothing
        m_IsDialogCanceled = False
    End Sub

    ''' <summary>
    ''' Goes through Initialize so that construction and reset always leave the same state.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub


End Class
End Namespace
