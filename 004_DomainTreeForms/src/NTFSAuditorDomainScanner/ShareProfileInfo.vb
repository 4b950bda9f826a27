' Holds the settings of one share scan profile as plain get/set properties with no checks or
' logic: names, paths, an integer mode, a Modes value and a list of share-domain wrappers. Callers
' fill it and read it back, so no call order is needed.
Imports NTFSAuditorCommon

Namespace NTFSAuditorDomainScanner
Public Class ShareProfileInfo


    ''' <summary>
    ''' Create, Edit and Delete take the implicit values 0, 1 and 2; OperationMode is a separate
    ''' Integer that this class never ties to this enum.
    ''' </summary>
    Public Enum Modes
        Create
        Edit
        Delete
    End Enum

    ''' <summary>
    ''' The string fields start empty, so their getters return Nothing only if a caller assigns
    ''' Nothing.
    ''' </summary>
    Private m_profileName As String = String.Empty

    Private m_operationMode As Integer

    Private m_selectedScanProfileName As String = String.Empty

    Private m_databasePath As String = String.Empty

    Private m_errorLogFile As String = String.Empty

    'list to hold all the share and   domains that is used by the failed share domain object
    Private m_shareDomWrapper As List(Of ShareDomainWrapper)
    'holds application path
    Private m_appPath As String = String.Empty
    'to hold the scan profile mode
    Private m_scanProfileMode As Modes
    ''' <summary>
    ''' Returns Create, the zero value, until set.
    ''' </summary>
    Public Property ScanProfileMode() As Modes
        Get
            Return m_scanProfileMode
        End Get
        Set(ByVal value As Modes)
            m_scanProfileMode = value
        End Set
    End Property
    Public Property AppPath() As String
        Get
            Return m_appPath
        End Get
        Set(ByVal Value As String)
            m_appPath = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter hands out the list itself, so a caller's changes show up here; it is Nothing
    ''' until assigned, since the field has no initializer.
    ''' </summary>
    Public Property ShareDomWrapper() As List(Of ShareDomainWrapper)
        Get
            Return m_shareDomWrapper
        End Get
        Set(ByVal value As List(Of ShareDomainWrapper))
            m_shareDomWrapper = value
        End Set
    End Property
    Public Property ErrorLogFile() As String
        Get
            Return m_errorLogFile
        End Get
        Set(ByVal value As String)
            m_errorLogFile = value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return m_profileName
        End Get
        Set(ByVal Value As String)
            m_profileName = Value
        End Set
    End Property
    Public Property OperationMode() As Integer
        Get
            Return m_operationMode
        End Get
        Set(ByVal Value As Integer)
            m_operationMode = Value
        End Set
    End Property
    Public Property SelectedScanProfileName() As String
        Get
            Return m_selectedScanProfileName
        End Get
        Set(ByVal Value As String)
            m_selectedScanProfileName = Value
        End Set
    End Property
    Public Property DatabasePath() As String
        Get
            Return m_databasePath
        End Get
        Set(ByVal Value As String)
            m_databasePath = Value
        End Set
    End Property

End Class
End Namespace
