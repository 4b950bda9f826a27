' Holds the state shared between the report and search screens: which report is selected and what
' kind it is, the host selection limits, the current step, and references to the reports TreeView
' and the search ListView. Every property reads and writes its own field with no checks, so each
' value is whatever the last caller set. The constructor applies the defaults in
' InitializeDefaultSettings. Fields not set there or by an initializer start as Nothing, False or
' 0.
Imports System.Windows.Forms

''' <summary>
''' This class holds the Search Information
''' </summary>
''' <remarks></remarks>
Public Class SearchInfo
    Private mbLoadOnlyDomain As Boolean ' holds bool variable whether the report loads only domains info
    Private mbIsStandardReport As Boolean  ' hold bool variable whether the report is standard report
    ''' <summary>
    ''' Stored as Object but exposed only as TreeView; since the setter accepts only a TreeView, the
    ''' CType in the getter returns that control or Nothing.
    ''' </summary>
    Private mobjReportsTreeview As Object ' Holds the Reports TreeView
    Private mstrReportName As String   'holds Report Name
    Private mstrReportID As String   'holds ReportIB
    Private mbIsDomainReport As Boolean    'Flag indicate whether the report is a Domain System info or Computer System info
    Private mbIsPermissionsReport As Boolean
    Private mbAllowDomainSelection As Boolean   'tell whether the curreent report allows domain selection
    Private mshrtMaximumServerSelection As Short ' Tells the maximum number of server that can be selected
    Private mbEnableApplyToOption As Boolean
    Private mstrEnumObjectType As String
    Private menuHostSelectionDescriptionType As PowerExportActionEnum
    ''' <summary>
    ''' Field initializers such as this one run before the constructor body, so these start values
    ''' are already in place when InitializeDefaultSettings runs.
    ''' </summary>
    Private miCurrentstep As Integer = 0 ' Holds th current step value
    Private mstrSearchReportName As String = String.Empty ' Holds the Search report name
    Private mbIsSearchLoaded As Boolean = False
    ''' <summary>
    ''' Assigning a ListView stores a reference to the live control, so changes made through this
    ''' property show on that control.
    ''' </summary>
    Private mlstReferenceListView As ListView ' Holds the reference to the Listview of search window
    Private mbOperationMode As Boolean ' Holds true = edit mode false=Add mode
    Private mbIsSearchReport As Boolean ' TRUE indicate that the repport is search resulting report
    Private mstrTempReportName As String ' String that a report for a search result


    Public Property ReferenceListView() As ListView
        Get
            Return mlstReferenceListView
        End Get
        Set(ByVal value As ListView)
            mlstReferenceListView = value
        End Set
    End Property
    Public Property IsSearchLoaded() As Boolean
        Get
            Return mbIsSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            mbIsSearchLoaded = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike ReportName and TempReportName, this starts as an empty string rather than Nothing.
    ''' </summary>
    Public Property SearchReportName() As String
        Get
            Return mstrSearchReportName
        End Get
        Set(ByVal value As String)
            mstrSearchReportName = value
        End Set
    End Property
    ''' <summary>
    ''' A new instance starts at False, which the field's comment gives as add mode.
    ''' </summary>
    Public Property OperationMode() As Boolean
        Get
            Return mbOperationMode
        End Get
        Set(ByVal value As Boolean)
            mbOperationMode = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted, including negatives; the value starts at 0.
    ''' </summary>
    Public Property Currentstep() As Integer
        Get
            Return miCurrentstep
        End Get
        Set(ByVal value As Integer)
            miCurrentstep = value
        End Set
    End Property

    ''' <summary>
    ''' Values run from 0 to 2. Since 0 is also the value of an unset field of this type, the
    ''' explicit assignment in InitializeDefaultSettings gives the same result as leaving it.
    ''' </summary>
    Public Enum PowerExportActionEnum
        PowerExportActionDefaultHostSelection = 0
        PowerExportActionUserAndGroupSelection = 1
        PowerExoprtActionSharedFolderSelection = 2
    End Enum

    Public Property LoadOnlyDomain() As Boolean
        Get
            Return mbLoadOnlyDomain
        End Get
        Set(ByVal value As Boolean)
            mbLoadOnlyDomain = value
        End Set
    End Property

    Public Property IsStandardReport() As Boolean
        Get
            Return mbIsStandardReport
        End Get
        Set(ByVal value As Boolean)
            mbIsStandardReport = value
        End Set
    End Property


    Public Property ReportsTreeview() As TreeView
        Get
            Return CType(mobjReportsTreeview, TreeView)
        End Get
        Set(ByVal value As TreeView)
            mobjReportsTreeview = value
        End Set
    End Property


    Public Property ReportName() As String
        Get
            Return mstrReportName
        End Get
        Set(ByVal value As String)
            mstrReportName = value
        End Set
    End Property

    Public Property ReportID() As String
        Get
            Return mstrReportID
        End Get
        Set(ByVal value As String)
            mstrReportID = value
        End Set
    End Property
    Public Property IsDomainReport() As Boolean
        Get
            Return mbIsDomainReport
        End Get
        Set(ByVal value As Boolean)
            mbIsDomainReport = value
        End Set
    End Property

    Public Property IsPermissionsReport() As Boolean
        Get
            Return mbIsPermissionsReport
        End Get
        Set(ByVal value As Boolean)
            mbIsPermissionsReport = value
        End Set
    End Property

    Public Property AllowDomainSelection() As Boolean
        Get
            Return mbAllowDomainSelection
        End Get
        Set(ByVal value As Boolean)
            mbAllowDomainSelection = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at -1 (INVALID_SCAN_PROFILE_IETM) after construction; the property itself accepts any
    ''' Short.
    ''' </summary>
    Public Property MaximumServerSelection() As Short
        Get
            Return mshrtMaximumServerSelection
        End Get
        Set(ByVal value As Short)
            mshrtMaximumServerSelection = value
        End Set
    End Property
    Public Property EnableApplyToOption() As Boolean
        Get
            Return mbEnableApplyToOption
        End Get
        Set(ByVal value As Boolean)
            mbEnableApplyToOption = value
        End Set
    End Property
    Public Property EnumObjectType() As String
        Get
            Return mstrEnumObjectType
        End Get
        Set(ByVal value As String)
            mstrEnumObjectType = value
        End Set
    End Property
    Public Property HostSelectionDescriptionType() As PowerExportActionEnum
        Get
            Return menuHostSelectionDescriptionType
        End Get
        Set(ByVal value As PowerExportActionEnum)
            menuHostSelectionDescriptionType = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the defaults that differ from a field's zero value: -1 for the server limit, and True
    ''' for domain selection and the apply-to option. It also sets the host selection type to its
    ''' default, 0.
    ''' </summary>
    Private Sub InitializeDefaultSettings()
        mshrtMaximumServerSelection = CShort(INVALID_SCAN_PROFILE_IETM)
        mbAllowDomainSelection = True
        mbEnableApplyToOption = True
        menuHostSelectionDescriptionType = PowerExportActionEnum.PowerExportActionDefaultHostSelection
    End Sub

    ''' <summary>
    ''' Every instance gets these defaults, so a new SearchInfo allows domain selection and the
    ''' apply-to option until a caller turns them off.
    ''' </summary>
    Public Sub New()
        InitializeDefaultSettings()
    End Sub

    ''' <summary>
    ''' Not set by the constructor, so a new instance starts as False; TempReportName likewise
    ''' starts as Nothing.
    ''' </summary>
    Public Property IsSearchReport() As Boolean
        Get
            Return mbIsSearchReport
        End Get
        Set(ByVal value As Boolean)
            mbIsSearchReport = value
        End Set
    End Property

    Public Property TempReportName() As String
        Get
            Return mstrTempReportName
        End Get
        Set(ByVal value As String)
            mstrTempReportName = value
        End Set
    End Property

End Class
