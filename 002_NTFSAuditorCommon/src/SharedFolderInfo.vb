''' <summary>
''' Holds the settings for one shared folder (its name, whether subfolders are included or traversed
''' and to what level, a dirty flag and a count of modified items) together with references to two
''' list views and a VB Collection, so they can be passed around as one object. Construction runs
''' InitializeClass and then InitializeVars to set defaults, and no member checks or reacts to the
''' values it stores.
''' </summary>
Public Class SharedFolderInfo
    Dim m_SharedFolderName As String
    Dim m_IncludeSubFolders As Boolean
    Dim m_TraverseFolders As Boolean
    Dim m_SubFolderLevel As Short
    Dim m_IsDirty As Boolean
    Dim m_NumberOfItemsModified As Short
    ''' <summary>
    ''' Setting these properties stores the caller's ListView or Collection object itself, so
    ''' changes made through either reference are seen by both.
    ''' </summary>
    Dim m_ApplyToSharedFoldersListview As System.Windows.Forms.ListView
    Dim m_SharedFoldersListCollection As Microsoft.VisualBasic.Collection
    Dim m_SourceSharedFoldersListview As System.Windows.Forms.ListView

    ''' <summary>
    ''' Sets the starting state: subfolders included, level 0, not dirty and no object references;
    ''' TraverseFolders and NumberOfItemsModified are not set here and keep False and 0.
    ''' </summary>
    Private Sub InitializeVars()
        ' -- Initialize all vars...
        m_SharedFolderName = Nothing
        m_IncludeSubFolders = True
        m_SubFolderLevel = 0
        m_IsDirty = False
        m_ApplyToSharedFoldersListview = Nothing
        m_SharedFoldersListCollection = Nothing
        m_SourceSharedFoldersListview = Nothing

    End Sub
    Public Property SharedFolderName() As String
        Get
            Return Me.m_SharedFolderName

        End Get
        Set(ByVal Value As String)
            Me.m_SharedFolderName = Value

        End Set

    End Property
    Public Property IncludeSubFolders() As Boolean
        Get
            Return Me.m_IncludeSubFolders

        End Get
        Set(ByVal Value As Boolean)
            Me.m_IncludeSubFolders = Value

        End Set

    End Property
    Public Property TraverseFolders() As Boolean
        Get
            Return Me.m_TraverseFolders

        End Get
        Set(ByVal Value As Boolean)
            Me.m_TraverseFolders = Value

        End Set

    End Property
    ''' <summary>
    ''' Stored as given with no range check, so a negative level is accepted.
    ''' </summary>
    Public Property SubFolderLevel() As Short
        Get
            Return Me.m_SubFolderLevel

        End Get
        Set(ByVal Value As Short)
            Me.m_SubFolderLevel = Value

        End Set

    End Property
    Public Property IsDirty() As Boolean
        Get
            Return Me.m_IsDirty

        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsDirty = Value

        End Set

    End Property
    ''' <summary>
    ''' Neither this count nor IsDirty changes on its own; callers set both.
    ''' </summary>
    Public Property NumberOfItemsModified() As Short
        Get
            Return Me.m_NumberOfItemsModified

        End Get
        Set(ByVal Value As Short)
            Me.m_NumberOfItemsModified = Value

        End Set

    End Property
    Public Property ApplyToSharedFoldersListview() As System.Windows.Forms.ListView
        Get
            Return Me.m_ApplyToSharedFoldersListview

        End Get
        Set(ByVal Value As System.Windows.Forms.ListView)
            Me.m_ApplyToSharedFoldersListview = Value

        End Set

    End Property
    Public Property SharedFoldersListCollection() As Microsoft.VisualBasic.Collection
        Get
            Return Me.m_SharedFoldersListCollection

        End Get
        Set(ByVal Value As Microsoft.VisualBasic.Collection)
            Me.m_SharedFoldersListCollection = Value

        End Set

    End Property
    Public Property SourceSharedFoldersListview() As System.Windows.Forms.ListView
        Get
            Return Me.m_SourceSharedFoldersListview

        End Get
        Set(ByVal Value As System.Windows.Forms.ListView)
            Me.m_SourceSharedFoldersListview = Value

        End Set

    End Property
    Private Sub InitializeClass()
        InitializeVars()

    End Sub
    ''' <summary>
    ''' Construction runs InitializeClass, which only calls InitializeVars.
    ''' </summary>
    Public Sub New()
        InitializeClass()

    End Sub
    ''' <summary>
    ''' Releases the three object references; the scalar settings keep their values.
    ''' </summary>
    Private Sub CleanupClass()
        ' -- Set objects to nothing for garbage collection...
        m_ApplyToSharedFoldersListview = Nothing
        m_SharedFoldersListCollection = Nothing
        m_SourceSharedFoldersListview = Nothing

    End Sub
End Class
