#Region "Imports"
Imports NTFSSecurityAuditorManager
#End Region

Namespace NTFSAuditorDomainScanner
    ''' <summary>
    ''' Defines properties required to pass the parameters.
    ''' </summary>
    Public Class UserProfileInfo

#Region "Private Variables and Properties"
        ''' <summary>
        ''' Unlike the other string fields, this one and mstrStartupPath start as Nothing, not
        ''' String.Empty, until their properties are set.
        ''' </summary>
        Private mstrErrorLogFileName As String

        ''' <summary>
        ''' This variable hold the path of the current application.
        ''' </summary>
        Private mstrStartupPath As String

        ''' <summary>
        ''' This variable holds the object of UserProfile class
        ''' where function for creating The different type of profiles to be implemented 
        ''' This is only a referance object which is decalared in the MDI form 
        ''' </summary>
        Public mobjUserProfile As UserProfile

        ''' <summary>
        ''' UserProfileInfo class which contains the entire profile information 
        ''' of the currently selected profile.
        ''' Containes different types of profiles such as
        ''' Server,Custom user accounts,etc.
        ''' </summary>
        Private mobjShowProfileInfoDetails As UserProfileInfo

        ''' <summary>
        ''' This dictionary object holds the servername's as keys whereas the corresponding
        ''' key values are pathname's
        ''' </summary>
        Private mdicSelectedServerList As New System.Collections.Generic.Dictionary(Of String, String)

        ''' <summary>
        ''' Dictinary object which holds the selected user accounts with corresponding 
        ''' ParentGroups. In case of "Custom User Accounts" profile, the dictionary object
        ''' contains "Nothing" in place of Parent Groups.
        ''' The servername is used as a Key for this dictionary object and its corresponding
        ''' values are selectd users/groups defined under every server's key 
        ''' (either "Custom User Accounts" or "Custom Groups" profile is executed)
        ''' </summary>
        Private mdicSelectedUserAccountsList As New System.Collections.Generic.Dictionary(Of String, List(Of String))

        ''' <summary>
        ''' This variable holds profile name given by the user.
        ''' </summary>
        Private mstrProfileName As String = String.Empty

        ''' <summary>
        ''' This enumeration set the value for the profile type, whether it is "Server"
        ''' or "Custom Groups" or "Custom User Accounts" profile, when saving the profile
        ''' </summary>
        Public Enum ProfileType
            ''' <summary>
            ''' Numbered from zero, so Server is 0 and ScanProfile is 1; ScanProfileMode passes
            ''' these numbers in and out.
            ''' </summary>
            Server
            ScanProfile
        End Enum

        ''' <summary>
        ''' Holds the value eather for "save" or "view" mode when clicking save button/view .
        ''' </summary>
        Public Enum Modes
            ''' <summary>
            ''' Create is 0, Edit is 1 and Delete is 2; OperationMode exchanges these as numeric
            ''' strings.
            ''' </summary>
            Create
            Edit
            Delete
        End Enum
        ''' <summary>
        ''' Defaults to Create (value 0) until OperationMode is set.
        ''' </summary>
        Private miMode As Modes


        Private mlvwSelectedServers As ListView

        ''' <summary>
        ''' This variable provides for determining the scan profile type through this variable 
        ''' it differentiates when saving the profile, whether it is "Servers" or 
        ''' "Custom User Accounts" or "Custom Groups" profile 
        ''' </summary>
        Private miProfileType As ProfileType

        ''' <summary>
        ''' Holds the value True if the user chooses UserAccounts Profile. 
        ''' </summary>
        Private mblnIsUserAccount As Boolean

        ''' <summary>
        ''' Holds the value True if the user chooses LocalGroups Profile(DomainScanner Only)
        ''' </summary>
        Private mblnIsLocalGroup As Boolean

        ''' <summary>
        ''' Holds the value True if the user chooses GlobalGroups Profile(DomainScanner Only)
        ''' </summary>
        Private mblnIsGlobalGroup As Boolean

        ''' <summary>
        ''' Holds the Selected ScanProfileName
        ''' </summary>
        Private mstrSelectedScanProfileName As String = String.Empty

        ''' <summary>
        ''' Contains ProductVersion found in Main Application
        ''' </summary>
        Private mstrProductVersion As String = String.Empty

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Exposes the mdicSelectedServerList variable
        ''' </summary>
        ''' <value>Private Class Level Variable mdicSelectedServerList </value>
        ''' <returns>Assigned With mdicSelectedServerList value </returns>
        Public Property SelectedServers() As System.Collections.Generic.Dictionary(Of String, String)
            Get
                ' Returns the same dictionary instance, so entries a caller adds or removes change
                ' this object's list. Keys use the default comparer, so server names that differ
                ' only in case are separate entries.
                Return mdicSelectedServerList
            End Get
            Set(ByVal Value As System.Collections.Generic.Dictionary(Of String, String))
                ' Replaces the whole dictionary rather than merging entries into it; assigning
                ' Nothing makes the getter return Nothing.
                mdicSelectedServerList = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the current startup path
        ''' </summary>
        ''' <value>String Dataype </value>
        ''' <returns>Returns the startup path mstrStartupPath </returns>
        Public Property AppPath() As String
            Get
                Return mstrStartupPath
            End Get
            Set(ByVal Value As String)
                ' Stored exactly as given, with no check that the path exists or ends with a
                ' separator.
                mstrStartupPath = Value
            End Set
        End Property

        ''' <summary>
        '''  Holds the Error Log File name assigned by UserProfiles.vb
        ''' </summary>
        ''' <value>String Value </value>
        ''' <returns>Returns the String mstrErrorLogFileName </returns>
        Public Property ErrorLogFileName() As String
            Get
                Return mstrErrorLogFileName
            End Get
            Set(ByVal Value As String)
                mstrErrorLogFileName = Value
            End Set
        End Property

        ''' <summary>
        ''' Hold the Class Object UserProfile assigned from UserProfiles.vb
        ''' </summary>
        ''' <value>"Object" Value</value>        
        ''' <remarks>mobjUserProfile variable is mainly used to create all types of Profiles
        ''' </remarks>
        Public WriteOnly Property ProfileObject() As UserProfile
            Set(ByVal Value As UserProfile)
                ' There is no getter, so callers can hand the profile object in but cannot read it
                ' back through this property; it is reached through the public mobjUserProfile
                ' field.
                mobjUserProfile = Value
            End Set
        End Property


        ''' <summary>
        ''' Exposes the mstrProfileName variable
        ''' </summary>
        ''' <value>Private Class Level Variable mstrProfileName </value>
        ''' <returns> mstrProfileName variable assigned value </returns>
        ''' <remarks>
        ''' Variable holds the string value when editing profiles
        ''' </remarks>
        Public Property ProfileName() As String
            Get
                Return mstrProfileName
            End Get
            Set(ByVal Value As String)
                mstrProfileName = Value
            End Set
        End Property

        ''' <summary>
        ''' Exposes the mdicSelectedUserAccountsList variable
        ''' </summary>
        ''' <value>Private Class Level Variable mdicSelectedUserAccountsList </value>
        ''' <returns> mdicSelectedUserAccountsList variable assigned value </returns>
        ''' <remarks> Holds the value for selected user accounts with corresponding
        ''' ParentGroups and ServerList
        ''' </remarks>
        Public Property SelectedUserAccounts() As System.Collections.Generic.Dictionary(Of String, List(Of String))
            Get
                ' Returns the same dictionary instance, so changes made by a caller are seen here.
                ' Server keys are case-sensitive under the default comparer.
                Return mdicSelectedUserAccountsList
            End Get
            Set(ByVal Value As System.Collections.Generic.Dictionary(Of String, List(Of String)))
                ' Replaces the whole dictionary; assigning Nothing makes the getter return
                ' Nothing.
                mdicSelectedUserAccountsList = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the value of user mode create/edit/view profiles
        ''' </summary>
        ''' <value>String 
        ''' </value>
        ''' <returns>String</returns>
        Public Property OperationMode() As String
            Get
                ' The mode is stored as the Modes enum but exposed as a String, so this returns
                ' the number as text, for example "1" for Edit rather than the name "Edit".
                Return miMode
            End Get
            Set(ByVal Value As String)
                ' The text is converted to a number before it is stored, so only numeric strings
                ' such as "0", "1" or "2" are accepted; a name like "Edit" raises an
                ' InvalidCastException. Numbers outside the enum are stored without a check.
                miMode = Value
            End Set
        End Property


        ''' <summary>
        ''' Exposes the miProfileType variable
        ''' </summary>
        ''' <value> Holds the scan profile value whether it is 
        ''' in CustomUserAccounts /Customgroups or servers scanprofiles</value>
        ''' <returns>miProfileType value </returns>
        ''' <remarks>Returns the scan profile mode "Integer" datatype</remarks>
        Public Property ScanProfileMode() As Integer
            Get
                ' Returns the enum as its number: 0 for Server and 1 for ScanProfile.
                Return miProfileType
            End Get
            Set(ByVal Value As Integer)
                ' Any integer is stored as it is; nothing limits it to the two defined ProfileType
                ' values.
                miProfileType = Value
            End Set
        End Property

        ''' <summary>
        ''' Checks to set if the selected nodes profile is User Accounts
        ''' </summary>
        ''' <value>Boolean Property 
        ''' </value>
        ''' <returns>True Or False</returns>
        Public Property IsUserAccount() As Boolean
            Get
                ' The user account, local group and global group flags are independent; nothing
                ' here stops more than one of them from being True at once.
                Return mblnIsUserAccount
            End Get
            Set(ByVal value As Boolean)
                mblnIsUserAccount = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the value of Local or Global groups for DomainScanner Profiles
        ''' </summary>
        ''' <value>Boolean Property 
        ''' </value>
        ''' <returns>True Or False</returns>
        Public Property IsLocalGroup() As Boolean
            Get
                Return mblnIsLocalGroup
            End Get
            Set(ByVal value As Boolean)
                mblnIsLocalGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the value of Local or Global groups for DomainScanner Profiles
        ''' </summary>
        ''' <value>Boolean Property 
        ''' </value>
        ''' <returns>True Or False</returns>
        Public Property IsGlobalGroup() As Boolean
            Get
                Return mblnIsGlobalGroup
            End Get
            Set(ByVal value As Boolean)
                mblnIsGlobalGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Exposes the mstrSelectedScanProfileName variable
        ''' </summary>
        ''' <value>Private Class Level Variable mstrSelectedScanProfileName </value>
        ''' <returns> mstrSelectedScanProfileName variable assigned value </returns>
        ''' <remarks>
        ''' Variable holds the string value when editing profiles
        ''' </remarks>
        Public Property SelectedScanProfileName() As String
            Get
                Return mstrSelectedScanProfileName
            End Get
            Set(ByVal value As String)
                mstrSelectedScanProfileName = value
            End Set
        End Property


        ''' <summary>
        ''' Exposes the mstrProductVersion variable
        ''' </summary>
        ''' <value>Private Class Level Variable mstrProductVersion </value>
        ''' <returns> mstrProductVersion variable assigned value </returns>
        ''' <remarks>
        ''' Variable holds ProductVersion of Overall Product
        ''' </remarks>
        Public Property ProductVersion() As String
            Get
                Return mstrProductVersion
            End Get
            Set(ByVal value As String)
                mstrProductVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the Database path of Overall Product
        ''' </summary>
        Private mstrDatabasePath As String = String.Empty

        ''' <summary>
        ''' Exposes the mstrDatabasePath variable
        ''' </summary>
        ''' <value>Private Class Level Variable mstrDatabasePath </value>
        ''' <returns> mstrDatabasePath variable assigned value </returns>
        Public Property DatabasePath() As String
            Get
                Return mstrDatabasePath
            End Get
            Set(ByVal value As String)
                ' Stored exactly as given; an empty string stays the default until a path is set.
                mstrDatabasePath = value
            End Set
        End Property
#End Region

    End Class
End Namespace
