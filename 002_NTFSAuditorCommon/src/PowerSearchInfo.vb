''' <summary>
''' Holds the name, description and type of a search as strings. Each property reads and writes its
''' own private field without checks or conversion, so every value starts as Nothing until a caller
''' sets it.
''' </summary>
Public Class PowerSearchInfo
    Private mstrSearchName As String
    Private mstrSearchDescription As String
    Private mstrSearchType As String

    Public Property SearchName() As String
        Get
            Return mstrSearchName
        End Get
        Set(ByVal value As String)
            mstrSearchName = value
        End Set
    End Property

    Public Property SearchDescription() As String
        Get
            Return mstrSearchDescription
        End Get
        Set(ByVal value As String)
            mstrSearchDescription = value
        End Set
    End Property

    Public Property SearchType() As String
        Get
            Return mstrSearchType
        End Get
        Set(ByVal value As String)
            mstrSearchType = value
        End Set
    End Property
End Class
