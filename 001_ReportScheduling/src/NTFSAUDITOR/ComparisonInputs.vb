Namespace NTFSAUDITOR
''' <summary>
''' Inputs for comparing saved audit archives: one ReferenceArchive path against the entries of
''' CompareArchive. Nothing here checks that the lists are non-empty or that the paths exist.
''' </summary>
Public Class ComparisonInputs

    Private _references As String = String.Empty
    ''' <summary>
    ''' Gets the reference archive
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReferenceArchive() As String
        Get
            Return _references
        End Get
        Set(ByVal value As String)
            _references = value
        End Set
    End Property

    ''' <summary>
    ''' The lists start empty, never Nothing, on a new instance. The getter returns the live list,
    ''' and the setter keeps the caller's reference.
    ''' </summary>
    Private _Comparearchive As New List(Of String)()
    ''' <summary>
    ''' Gets the Compare archives
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CompareArchive() As List(Of String)
        Get
            Return _Comparearchive
        End Get
        Set(ByVal value As List(Of String))
            _Comparearchive = value
        End Set
    End Property

    Private _Absolutereports As New List(Of String)()
    ''' <summary>
    ''' Gets the Absolute reports
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Absolutereports() As List(Of String)
        Get
            Return _Absolutereports
        End Get
        Set(ByVal value As List(Of String))
            _Absolutereports = value
        End Set
    End Property

    Private _exportpath As String = String.Empty
    ''' <summary>
    ''' Gets Or Sets the Export path
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Exportpath() As String
        Get
            Return _exportpath
        End Get
        Set(ByVal value As String)
            _exportpath = value
        End Set
    End Property


End Class
End Namespace
