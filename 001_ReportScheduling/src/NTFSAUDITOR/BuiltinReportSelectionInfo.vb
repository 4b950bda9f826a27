' Holds the choices made for one built-in report so they can be passed around as a single object.
' It carries the report's identity text, the target domains, servers, shared folders and groups,
' the per-target user-name and password lists, the permission and account filters, and flags for
' the report kind and output options. It has no methods, only properties over private fields.
' Nothing here reads, checks or changes the values, so whatever a caller assigns is exactly what
' the next reader gets.
Imports NTFSSecurityAuditorCommon.BaseClasses
Imports NTFSSecurityAuditorCommon.Enumerations


Namespace NTFSAUDITOR
''' <summary>
''' Every property stores and returns its value as given, with no validation and no change
''' notification, so Nothing is accepted for any reference-typed property.
''' </summary>
Public Class BuiltinReportSelectionInfo

    ''' <summary>
    ''' The string fields start as empty strings, so reading ReportName, ReportKey,
    ''' ReportDescription, ReportCategory or SearchReportName before assignment returns "" rather
    ''' than Nothing.
    ''' </summary>
    Private _reportName As String = String.Empty
    ''' <summary>
    ''' Gets Or Sets Repost Name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReportName() As String
        Get
            Return _reportName
        End Get
        Set(ByVal value As String)
            _reportName = value
        End Set
    End Property


    Private _reportKey As String = String.Empty
    ''' <summary>
    ''' Gets Or Sets Report Unique Key
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReportKey() As String
        Get
            Return _reportKey
        End Get
        Set(ByVal value As String)
            _reportKey = value
        End Set
    End Property


    Private _reportDescription As String = String.Empty
    ''' <summary>
    ''' Gets Or Seta ReportDescription
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReportDescription() As String
        Get
            Return _reportDescription
        End Get
        Set(ByVal value As String)
            _reportDescription = value
        End Set
    End Property


    Private _reportCategory As String = String.Empty
    ''' <summary>
    ''' Gets Or Sets Report Category
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReportCategory() As String
        Get
            Return _reportCategory
        End Get
        Set(ByVal value As String)
            _reportCategory = value
        End Set
    End Property


    ''' <summary>
    ''' Like the other Boolean fields without an initializer, this starts as False.
    ''' </summary>
    Private _groupsRequired As Boolean
    Public Property GroupsRequired() As Boolean
        Get
            Return _groupsRequired
        End Get
        Set(ByVal value As Boolean)
            _groupsRequired = value
        End Set
    End Property

    ''' <summary>
    ''' The target list is typed as Object and is never inspected here, so the caller decides its
    ''' concrete type; the getter returns the same object reference that the setter received.
    ''' </summary>
    Private _domainLst As Object
    Public Property DomainList() As Object
        Get
            Return _domainLst
        End Get
        Set(ByVal value As Object)
            _domainLst = value
        End Set
    End Property

    ''' <summary>
    ''' Shared folders follow the same untyped pattern as DomainList.
    ''' </summary>
    Private _SharedFolderLst As Object
    Public Property SharedFolderList() As Object
        Get
            Return _SharedFolderLst
        End Get
        Set(ByVal value As Object)
            _SharedFolderLst = value
        End Set
    End Property


    ''' <summary>
    ''' Servers follow the same untyped pattern as DomainList.
    ''' </summary>
    Private _serverLst As Object
    Public Property ServerList() As Object
        Get
            Return _serverLst
        End Get
        Set(ByVal value As Object)
            _serverLst = value
        End Set
    End Property
    ''' <summary>
    ''' Groups follow the same untyped pattern as DomainList, and GroupsRequired does not depend on
    ''' whether this list is set.
    ''' </summary>
    Private _groupsLst As Object
    Public Property GroupsList() As Object
        Get
            Return _groupsLst
        End Get
        Set(ByVal value As Object)
            _groupsLst = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False, so a new instance counts as not cancelled until a caller sets this.
    ''' </summary>
    Private _cancelled As Boolean
    Public Property IsDialogCancelled() As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property

    ''' <summary>
    ''' The report-kind flags (IspermissionReport, IsSearchReport, IsAuditReport, IsBasic) are
    ''' independent Booleans; nothing here keeps more than one of them from being True.
    ''' </summary>
    Private _Ispermissionreport As Boolean
    Public Property IspermissionReport() As Boolean
        Get
            Return _Ispermissionreport
        End Get
        Set(ByVal value As Boolean)
            _Ispermissionreport = value
        End Set
    End Property

    Private _IsSearchReport As Boolean
    Public Property IsSearchReport() As Boolean
        Get
            Return _IsSearchReport
        End Get
        Set(ByVal value As Boolean)
            _IsSearchReport = value
        End Set
    End Property

    ''' <summary>
    ''' The property is declared above its backing field. The getter hands out the live list, so a
    ''' caller that adds to the returned list changes this object directly.
    ''' </summary>
    Public Property SelectedAceTypes() As List(Of String)
        Get
            Return _selectedacetypes
        End Get
        Set(ByVal value As List(Of String))
            _selectedacetypes = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, so a fresh instance returns an empty collection instead of Nothing
    ''' until a setter assigns something else.
    ''' </summary>
    Private _selectedacetypes As New List(Of String)

    ''' <summary>
    ''' Gets Or Sets the BasicPermissions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _basicPermissions As New List(Of String)()
    ''' <summary>
    ''' Same live-list behaviour as SelectedAceTypes: the getter returns the stored list itself, so
    ''' changes made by callers are visible to every later reader.
    ''' </summary>
    Public Property BasicPermissions() As List(Of String)
        Get
            Return _basicPermissions
        End Get
        Set(ByVal value As List(Of String))
            _basicPermissions = value
        End Set
    End Property


    ''' <summary>
    ''' Also starts empty and is returned by reference, independent of BasicPermissions.
    ''' </summary>
    Private _Advancedpermissions As New List(Of String)()
    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return _Advancedpermissions
        End Get
        Set(ByVal value As List(Of String))
            _Advancedpermissions = value
        End Set
    End Property

    Private _searchReportName As String = String.Empty
    Public Property SearchReportName() As String
        Get
            Return _searchReportName
        End Get
        Set(ByVal value As String)
            _searchReportName = value
        End Set
    End Property

    ''' <summary>
    ''' IncludeFiles, ExactPermissions and HideIdenticalPermissions all start False until a caller
    ''' sets them.
    ''' </summary>
    Private _includeFile As Boolean = False
    ''' <summary>
    ''' Gets Or Sets or the IncludeFiles
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IncludeFiles() As Boolean
        Get
            Return _includeFile
        End Get
        Set(ByVal value As Boolean)
            _includeFile = value
        End Set
    End Property

    Private _exactpermissions As Boolean = False
    ''' <summary>
    ''' Getss or the Sets ExactPermissions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ExactPermissions() As Boolean
        Get
            Return _exactpermissions
        End Get
        Set(ByVal value As Boolean)
            _exactpermissions = value
        End Set
    End Property

    Private _removeIdenticalpermissions As Boolean = False
    ''' <summary>
    ''' Gets Or Sets Hide Identical Permissions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HideIdenticalPermissions() As Boolean
        Get
            Return _removeIdenticalpermissions
        End Get
        Set(ByVal value As Boolean)
            _removeIdenticalpermissions = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list and is returned by reference, like the permission lists.
    ''' </summary>
    Private _selectedAccounts As New List(Of String)
    ''' <summary>
    ''' Gets Or Sets selected Accounts
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedAccounts() As List(Of String)
        Get
            Return _selectedAccounts
        End Get
        Set(ByVal value As List(Of String))
            _selectedAccounts = value
        End Set
    End Property

    ''' <summary>
    ''' IncludeMembership and IncludeSID default to False.
    ''' </summary>
    Private _includemembership As Boolean
    Public Property IncludeMembership() As Boolean
        Get
            Return _includemembership
        End Get
        Set(ByVal value As Boolean)
            _includemembership = value
        End Set
    End Property

    Private _includesid As Boolean
    Public Property IncludeSID() As Boolean
        Get
            Return _includesid
        End Get
        Set(ByVal value As Boolean)
            _includesid = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a raw Integer with no range check; it is 0 until assigned.
    ''' </summary>
    Private _InheritanceMode As Integer
    Public Property InheritanceMode() As Integer
        Get
            Return _InheritanceMode
        End Get
        Set(ByVal value As Integer)
            _InheritanceMode = value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty and is returned by reference, like the other String lists.
    ''' </summary>
    Private _commonpermissions As New List(Of String)
    ''' <summary>
    ''' Gets Or Sets CommonPermissions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CommonPermissions() As List(Of String)
        Get
            Return _commonpermissions
        End Get
        Set(ByVal value As List(Of String))
            _commonpermissions = value
        End Set
    End Property

    Private _iscurrentServer As Boolean = False

    ''' <summary>
    ''' The count is stored as an Integer but exposed as a String, so VB's implicit conversion
    ''' applies on both sides. A stored 3 is read back as "3", text "3.7" is stored as 4, and
    ''' non-numeric text such as "abc" raises InvalidCastException in the setter.
    ''' </summary>
    Private _serverCounter As Integer
    Public Property ServerCounter() As String
        Get
            Return _serverCounter
        End Get
        Set(ByVal value As String)
            _serverCounter = value
        End Set
    End Property

    ''' <summary>
    ''' Same Integer-behind-String conversion as ServerCounter.
    ''' </summary>
    Private _domainCounter As Integer
    Public Property DomainCounter() As String
        Get
            Return _domainCounter
        End Get
        Set(ByVal value As String)
            _domainCounter = value
        End Set
    End Property

    ''' <summary>
    ''' Same Integer-behind-String conversion as ServerCounter.
    ''' </summary>
    Private _sharedFolderCounter As Integer
    Public Property SharedFolderCounter() As String
        Get
            Return _sharedFolderCounter
        End Get
        Set(ByVal value As String)
            _sharedFolderCounter = value
        End Set
    End Property

    ''' <summary>
    ''' The domain and server user-name and password lists are untyped objects kept beside
    ''' DomainList and ServerList; nothing here ties their sizes or order to those lists.
    ''' </summary>
    Private _domainUserNameList As Object
    Public Property DomainUserNameList() As Object
        Get
            Return _domainUserNameList
        End Get
        Set(ByVal value As Object)
            _domainUserNameList = value
        End Set
    End Property

    Private _domainPasswordList As Object
    Public Property DomainPasswordList() As Object
        Get
            Return _domainPasswordList
        End Get
        Set(ByVal value As Object)
            _domainPasswordList = value
        End Set
    End Property

    Private _serverUserNameList As Object
    Public Property ServerUserNameList() As Object
        Get
            Return _serverUserNameList
        End Get
        Set(ByVal value As Object)
            _serverUserNameList = value
        End Set
    End Property

    Private _serverPasswordList As Object
    Public Property ServerPasswordList() As Object
        Get
            Return _serverPasswordList
        End Get
        Set(ByVal value As Object)
            _serverPasswordList = value
        End Set
    End Property

    Private _IsauditReport As Boolean
    Public Property IsAuditReport() As Boolean
        Get
            Return _IsauditReport
        End Get
        Set(ByVal value As Boolean)
            _IsauditReport = value
        End Set
    End Property

    Private mIsBasic As Boolean
    Public Property IsBasic() As Boolean
        Get
            Return mIsBasic
        End Get
        Set(ByVal value As Boolean)
            mIsBasic = value
        End Set
    End Property

End Class
End Namespace
