' Holds, in shared fields, the parameters for directory and connection tasks that run through a
' single ProcessStatusUpdater, and loads Active Directory domains into a tree view. Each Show
' method first copies its arguments into shared properties and then calls StartProcess with a
' fixed or caller-given id string. StartProcess gets no other arguments, so whatever handles that
' id must read the properties, and they must be set before the call. GetDomainsAD reads the stored
' domain list from either the local list file or a SQL Server database, chosen by BackEndDatabase,
' and adds one tree node per domain. LoadADDomainList_temp fills the domain table from the WinNT
' provider's top-level entries.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Pelvera.Office.Application.UI

Partial Public Class ADConnectionManager
#Region " Constants & Graphic Variables "
    ''' <summary>
    ''' This string variable holds the module name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-ADConnectionManager"
#End Region 'Constants & Graphic Variables

#Region " Class Variables "

    ''' <summary>
    ''' Cancel flag, read and written only through isCancelled; nothing in this class sets it apart
    ''' from that property.
    ''' </summary>
    Private Shared m_isCancelled As Boolean
    ''' <summary>
    ''' Every Show method hands its work to this one shared updater, so a second call can overwrite
    ''' the shared parameters of the first. WithEvents lets this class handle the updater's events.
    ''' </summary>
    Private Shared WithEvents processupdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Last id given to ShowProcessStatus, ShowStatusEnumeration or ShowStatusEnumerationCombo,
    ''' read back through CommonEventid.
    ''' </summary>
    Private Shared EmailEventid As String = String.Empty

    ''' <summary>
    ''' Holds the datagridview which is passed as a parameter
    ''' at runtime.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared m_CommonGrid As DataGridView

    ''' <summary>
    ''' Class variable to hold the User Name
    ''' for establishing the connections.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared StUserName As String = String.Empty

    ''' <summary>
    ''' Class variable to hold the Password
    ''' for establishing the connections.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared StPassword As String = String.Empty
    ''' <summary>
    ''' A separate field from m_IsLocalBinding, so LocalBinding and IsLocalBinding do not share a
    ''' value. Setting one leaves the other unchanged.
    ''' </summary>
    Private Shared BlLocalBinding As Boolean = False


    ''' <summary>
    ''' ShowStatusEnumeration fills ATree and ANodeDomain, and ShowStatusEnumerationCombo fills
    ''' ReferenceCombo and ANodeDomainName. The last four fields are written by both methods. Each
    ''' call leaves the other method's own fields holding whatever an earlier call put there.
    ''' </summary>
    Private Shared m_ATree As TreeView
    Private Shared m_ANodeDomain As TreeNode
    Private Shared m_ReferenceCombo As ComboBox
    Private Shared m_ANodeDomainName As String
    Private Shared m_ABWithSelectedPicture As Boolean
    Private Shared m_AStr_SelPict As String
    Private Shared m_AStr_DomainName As String
    Private Shared m_ABWithRoot As Boolean

    ''' <summary>
    ''' Written by ShowStatusForAllDomains and, directly through the field, by ShowBinding, so
    ''' whichever ran last decides the value.
    ''' </summary>
    Private Shared m_BuiltDomainName As String = String.Empty
    Private Shared StUserPath As String = String.Empty
    ''' <summary>
    ''' Stores the caller's own dictionary reference, not a copy, so entries added through
    ''' DomainMachines are visible to the caller.
    ''' </summary>
    Private Shared m_DomainMachines As Dictionary(Of String, String)
    Private Shared m_BuiltServerName As String = String.Empty
    ''' <summary>
    ''' Starts as a new TreeView that belongs to no form until a caller replaces it through
    ''' DomainTree.
    ''' </summary>
    Private Shared m_DomainTree As New TreeView
    ''' <summary>
    ''' These four settings match the flag parameters of GetDomainsAD, but that function takes its
    ''' own arguments and does not read these fields.
    ''' </summary>
    Private Shared m_OnlyDomains As Boolean = False
    Private Shared m_DomainWithRoot As Boolean = False
    Private Shared m_DomainSelPict As String = String.Empty
    Private Shared m_DomainForced As Boolean = False

#End Region 'Class Variables

#Region " Shared Variables "

    ''' <summary>
    ''' Each table is created with a name but no columns. The setters can swap in another table, and
    ''' every caller of the getter shares that one object.
    ''' </summary>
    Private Shared m_ForestConnectionTable As New DataTable("Profile Details")
    Private Shared m_ConnectionTable As New DataTable("Profile Details")
    Private Shared m_TempProfileTable As New DataTable("ProfileTable")
    Private Shared m_ForestTempProfileTable As New DataTable("ProfileTable")

    ''' <summary>
    ''' Variables to hold default Database type credentials.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared m_BackEndDatabase As Integer = 0
    Private Shared m_SQLServerName As String = String.Empty
    Private Shared m_SQLServerUserName As String = String.Empty
    Private Shared m_CurrentAuthMode As Integer = 0
    Private Shared m_SQLServerUserPassword As String = String.Empty

#End Region 'Shared Variables

    ''' <summary>
    ''' Credentials kept apart from UserName and Password, so the Show methods that overwrite
    ''' UserName and Password leave these unchanged.
    ''' </summary>
    Private Shared m_ForestEnumUserName As String = String.Empty
    Private Shared m_ForestEnumPassword As String = String.Empty
    Private Shared m_ServerEnumUserName As String = String.Empty
    Private Shared m_ServerEnumPassword As String = String.Empty
    Private Shared m_IsLocalBinding As Boolean = False

#Region " Variables "

    ''' <summary>
    ''' Win32 call that cancels a network connection by local device or remote name; dwFlags and
    ''' fForce go straight to the API. It returns 0 on success. Auto lets the runtime pick the
    ''' Unicode or ANSI entry point.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" Alias "WNetCancelConnection2" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer

#End Region 'Variables

#Region " Properties "

    ''' <summary>
    ''' Backed by m_IsLocalBinding, not by BlLocalBinding, which LocalBinding and the enumeration
    ''' methods use.
    ''' </summary>
    Public Shared Property IsLocalBinding() As Boolean
        Get
            Return m_IsLocalBinding
        End Get
        Set(ByVal value As Boolean)
            m_IsLocalBinding = value
        End Set
    End Property

    Public Shared Property ServerEnumUserName() As String
        Get
            Return m_ServerEnumUserName
        End Get
        Set(ByVal value As String)
            m_ServerEnumUserName = value
        End Set
    End Property

    Public Shared Property ServerEnumPassword() As String
        Get
            Return m_ServerEnumPassword
        End Get
        Set(ByVal value As String)
            m_ServerEnumPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mGlob.iEnumerationMode, so the value is global state outside this class and
    ''' is shared with every other user of mGlob.
    ''' </summary>
    Public Shared Property EnumerationMode() As Integer
        Get
            Return mGlob.iEnumerationMode
        End Get
        Set(ByVal value As Integer)
            mGlob.iEnumerationMode = value
        End Set
    End Property

    Public Shared Property ForestEnumUserName() As String
        Get
            Return m_ForestEnumUserName
        End Get
        Set(ByVal value As String)
            m_ForestEnumUserName = value
        End Set
    End Property

    Public Shared Property ForestEnumPassword() As String
        Get
            Return m_ForestEnumPassword
        End Get
        Set(ByVal value As String)
            m_ForestEnumPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Compared with mGlob.DatabaseOption.MDB and mGlob.DatabaseOption.SQL to choose the store. Any
    ''' other value makes GetDomainsAD and LoadADDomainList_temp open no connection.
    ''' </summary>
    Public Shared Property BackEndDatabase() As Integer
        Get
            Return m_BackEndDatabase
        End Get
        Set(ByVal value As Integer)
            m_BackEndDatabase = value
        End Set
    End Property

    Public Shared Property SQLServerName() As String
        Get
            Return m_SQLServerName
        End Get
        Set(ByVal value As String)
            m_SQLServerName = value
        End Set
    End Property

    Public Shared Property SQLServerUserPassword() As String
        Get
            Return m_SQLServerUserPassword
        End Get
        Set(ByVal value As String)
            m_SQLServerUserPassword = value
        End Set
    End Property

    Public Shared Property SQLServerUserName() As String
        Get
            Return m_SQLServerUserName
        End Get
        Set(ByVal value As String)
            m_SQLServerUserName = value
        End Set
    End Property

    Public Shared Property CurrentAuthMode() As Integer
        Get
            Return m_CurrentAuthMode
        End Get
        Set(ByVal value As Integer)
            m_CurrentAuthMode = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the live table, not a copy, so rows a caller adds are seen by every other
    ''' user.
    ''' </summary>
    Public Shared Property ForestConnectionTable() As DataTable
        Get
            Return m_ForestConnectionTable
        End Get
        Set(ByVal value As DataTable)
            m_ForestConnectionTable = value
        End Set
    End Property

    Public Shared Property ForestTempProfileTable() As DataTable
        Get
            Return m_ForestTempProfileTable
        End Get
        Set(ByVal value As DataTable)
            m_ForestTempProfileTable = value
        End Set
    End Property

    Public Shared Property ConnectionTable() As DataTable
        Get
            Return m_ConnectionTable
        End Get
        Set(ByVal value As DataTable)
            m_ConnectionTable = value
        End Set
    End Property

    Public Shared Property TempProfileTable() As DataTable
        Get
            Return m_TempProfileTable
        End Get
        Set(ByVal value As DataTable)
            m_TempProfileTable = value
        End Set
    End Property

    Public Shared Property DomainForced() As Boolean
        Get
            Return m_DomainForced
        End Get
        Set(ByVal value As Boolean)
            m_DomainForced = value
        End Set
    End Property

    Public Shared Property DomainWithRoot() As Boolean
        Get
            Return m_DomainWithRoot
        End Get
        Set(ByVal value As Boolean)
            m_DomainWithRoot = value
        End Set
    End Property

    Public Shared Property DomainSelPict() As String
        Get
            Return m_DomainSelPict
        End Get
        Set(ByVal value As String)
            m_DomainSelPict = value
        End Set
    End Property

    Public Shared Property OnlyDomains() As Boolean
        Get
            Return m_OnlyDomains
        End Get
        Set(ByVal value As Boolean)
            m_OnlyDomains = value
        End Set
    End Property

    Public Shared Property DomainTree() As TreeView
        Get
            Return m_DomainTree
        End Get
        Set(ByVal value As TreeView)
            m_DomainTree = value
        End Set
    End Property

    Public Shared Property BuiltServerName() As String
        Get
            Return m_BuiltServerName
        End Get
        Set(ByVal value As String)
            m_BuiltServerName = value
        End Set
    End Property

    Public Shared Property isCancelled() As Boolean
        Get
            Return m_isCancelled
        End Get
        Set(ByVal value As Boolean)
            m_isCancelled = value
        End Set
    End Property

    ''' <summary>
    ''' May be Nothing until ShowStatusForAllDomains or the setter assigns a dictionary.
    ''' </summary>
    Public Shared Property DomainMachines() As Dictionary(Of String, String)
        Get
            Return m_DomainMachines
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            m_DomainMachines = value
        End Set
    End Property

    Public Shared Property BuiltDomainName() As String
        Get
            Return m_BuiltDomainName
        End Get
        Set(ByVal value As String)
            m_BuiltDomainName = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by ShowStatusEnumeration, ShowStatusEnumerationCombo and ShowBinding, so each of
    ''' those calls replaces the credentials an earlier one stored.
    ''' </summary>
    Public Shared Property UserName() As String
        Get
            Return StUserName
        End Get
        Set(ByVal value As String)
            StUserName = value
        End Set
    End Property

    Public Shared Property Password() As String
        Get
            Return StPassword
        End Get
        Set(ByVal value As String)
            StPassword = value
        End Set
    End Property

    Public Shared Property LocalBinding() As Boolean
        Get
            Return BlLocalBinding
        End Get
        Set(ByVal value As Boolean)
            BlLocalBinding = value
        End Set
    End Property

    Public Shared Property ATree() As TreeView
        Get
            Return m_ATree
        End Get
        Set(ByVal value As TreeView)
            m_ATree = value
        End Set
    End Property

    Public Shared Property ReferenceCombo() As ComboBox
        Get
            Return m_ReferenceCombo
        End Get
        Set(ByVal value As ComboBox)
            m_ReferenceCombo = value
        End Set
    End Property

    Public Shared Property ANodeDomainName() As String
        Get
            Return m_ANodeDomainName
        End Get
        Set(ByVal value As String)
            m_ANodeDomainName = value
        End Set
    End Property

    Public Shared Property ANodeDomain() As TreeNode
        Get
            Return m_ANodeDomain
        End Get
        Set(ByVal value As TreeNode)
            m_ANodeDomain = value
        End Set
    End Property

    Public Shared Property ABWithSelectedPicture() As Boolean
        Get
            Return m_ABWithSelectedPicture
        End Get
        Set(ByVal value As Boolean)
            m_ABWithSelectedPicture = value
        End Set
    End Property

    Public Shared Property AStr_SelPict() As String
        Get
            Return m_AStr_SelPict
        End Get
        Set(ByVal value As String)
            m_AStr_SelPict = value
        End Set
    End Property

    Public Shared Property AStr_DomainName() As String
        Get
            Return m_AStr_DomainName
        End Get
        Set(ByVal value As String)
            m_AStr_DomainName = value
        End Set
    End Property

    Public Shared Property ABWithRoot() As Boolean
        Get
            Return m_ABWithRoot
        End Get
        Set(ByVal value As Boolean)
            m_ABWithRoot = value
        End Set
    End Property

    ''' <summary>
    ''' Grid most recently handed to ShowProcessStatus or ShowStatus.
    ''' </summary>
    Public Shared Property CommonGrid() As DataGridView
        Get
            Return m_CommonGrid
        End Get
        Set(ByVal value As DataGridView)
            m_CommonGrid = value
        End Set
    End Property

    Public Shared Property CommonEventid() As String
        Get
            Return EmailEventid
        End Get
        Set(ByVal value As String)
            EmailEventid = value
        End Set
    End Property

#End Region 'Properties

#Region " Show Process Status "

    ''' <summary>
    ''' Stores the id and grid, then starts the updater with that same id, so the id both names the
    ''' task and is kept in CommonEventid.
    ''' </summary>
    Public Shared Sub ShowProcessStatus(ByVal id As String, ByRef dgGrid As DataGridView)
        Try
            ' Both assignments must come before StartProcess, because the id is the only value
            ' passed to the updater.
            CommonEventid = id
            CommonGrid = dgGrid
            processupdater.StartProcess(Nothing, id, Nothing)
        Catch ex As Exception
            ' Failures are only logged, not rethrown, so the caller cannot tell that the task did
            ' not start.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowProcessStatus")
        End Try
    End Sub

    ''' <summary>
    ''' Builds an unattached row whose cells follow ContentGrid's columns and fills them from values
    ''' in order. The row joins the grid only when it is added, and any error is logged and
    ''' swallowed.
    ''' </summary>
    Public Shared Sub AddRow(ByVal ContentGrid As DataGridView, ByVal values() As Object)
        Try
            Dim row As New DataGridViewRow
            row.CreateCells(ContentGrid, values)
            ContentGrid.Rows.Add(row)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRow")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the fixed id "LoadExistingConnections" and does not update CommonEventid, which keeps
    ''' the id from the previous call.
    ''' </summary>
    Public Shared Sub ShowStatus(ByRef dgGrid As DataGridView)
        Try
            CommonGrid = dgGrid
            processupdater.StartProcess(Nothing, "LoadExistingConnections", Nothing)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatus")
        End Try
    End Sub

    ''' <summary>
    ''' The ByRef parameters are only copied into shared fields. For strings and Booleans, later
    ''' changes to the fields do not flow back to the caller's variables, while the tree and node
    ''' stay the same objects the caller holds.
    ''' </summary>
    Public Shared Sub ShowStatusEnumeration(ByVal id As String, ByVal stUserName As String, ByVal stPassword As String, ByVal blLocalBinding As Boolean, ByRef trATree As TreeView, ByRef tnANodeDomain As TreeNode, ByRef blABWithSelectedPicture As Boolean, ByRef stAStr_SelPict As String, Optional ByRef stAStr_DomainName As String = "", Optional ByRef blABWithRoot As Boolean = True)
        Try
            CommonEventid = id
            UserName = stUserName
            Password = stPassword
            LocalBinding = blLocalBinding
            ATree = trATree
            ANodeDomain = tnANodeDomain
            ABWithSelectedPicture = blABWithSelectedPicture
            AStr_SelPict = stAStr_SelPict
            AStr_DomainName = stAStr_DomainName
            ABWithRoot = blABWithRoot
            ' Runs under the fixed id "enumerate" even though the caller's id was stored in
            ' CommonEventid just above.
            processupdater.StartProcess(Nothing, "enumerate", Nothing)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusEnumeration")
        End Try
    End Sub

    Public Shared Sub ShowStatusEnumerationCombo(ByVal strDCName As String, ByVal id As String, ByVal stUserName As String, ByVal stPassword As String, ByVal blLocalBinding As Boolean, ByRef cboRefenceCombo As ComboBox, ByRef strANodeDomain As String, ByRef blABWithSelectedPicture As Boolean, ByRef stAStr_SelPict As String, Optional ByRef stAStr_DomainName As String = "", Optional ByRef blABWithRoot As Boolean = True)
        Try
            CommonEventid = id
            UserName = stUserName
            Password = stPassword
            LocalBinding = blLocalBinding
            ReferenceCombo = cboRefenceCombo
            ANodeDomainName = strANodeDomain
            ABWithSelectedPicture = blABWithSelectedPicture
            AStr_SelPict = stAStr_SelPict
            AStr_DomainName = stAStr_DomainName
            ABWithRoot = blABWithRoot
            ' Fixed id "enumerateCombo". Only the combo and the domain name string are set here,
            ' so ATree and ANodeDomain keep their earlier values.
            processupdater.StartProcess(Nothing, "enumerateCombo", Nothing)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusEnumerationCombo")
        End Try
    End Sub

    ''' <summary>
    ''' Does not touch the credentials, so the task runs with whatever UserName and Password were
    ''' last stored.
    ''' </summary>
    Public Shared Sub ShowStatusForAllDomains(ByVal strDomainName As String, ByRef dctMachines As Dictionary(Of String, String))
        Try
            BuiltDomainName = strDomainName
            m_DomainMachines = dctMachines
            ' Fixed id "AllDomains". The machine dictionary is the caller's own object, so the
            ' caller sees what the task puts in it.
            processupdater.StartProcess(Nothing, "AllDomains", Nothing)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForAllDomains")
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the shared credentials that ShowStatusEnumeration or ShowStatusEnumerationCombo
    ''' may have set, then starts the "BIND" task.
    ''' </summary>
    Public Shared Sub ShowBinding(ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String)
        Try
            m_BuiltDomainName = strDomainName
            UserName = strUserName
            Password = strPassword
            processupdater.StartProcess(Nothing, "BIND", Nothing)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowBinding")
        End Try
    End Sub

#End Region 'Show Process Status

#Region " Functions "

#Region " Function GetDomainsAD "

    ''' **********************************
    ''' Purpose       : Loads the domains into the tblADDomains table and adds
    '''                 them to the given tree view.
    ''' *********************************
    Public Shared Function GetDomainsAD(ByRef ATree As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean

        ' Any error from here on jumps to L1. Nodes already added to the tree before the failure
        ' stay there.
        On Error GoTo L1
        Dim AConnect As Object
        Dim ARecordset As Object
        Dim ANodeDomain As New TreeNode
        Dim ABOK As Boolean = False
        Dim ABContinue As Boolean = False
        ' Prefix for the SQL table name, left empty unless the back end is SQL Server.
        Dim SQLServer As Object = String.Empty

        ' The result is set to True here and is set to False when the store could not be opened
        ' or a row failed.
        GetDomainsAD = True

        ' A forced load empties both the domain and server tables first, so the tree is rebuilt
        ' only from what is loaded now. BackEndDatabase MDB uses the local list file, and SQL uses
        ' the SQL Server database named after this computer.
        If ABForced Then
            ' Both tables are emptied in the chosen store. For SQL the database name is built from
            ' the computer name, so on a computer named WS01 it is "NTFSSecurityAuditor-WS01".
            If (BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.Zap("tblADDomains", mGlob.CurrentPath("ARKMain.lst", True), "")
                mGlob.Zap("tblADServers", mGlob.CurrentPath("ARKMain.lst", True), "")
            ElseIf (BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                mGlob.ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
            End If
        End If

        ' Example: with the SQL back end, the query at the SQL branch below becomes "Select
        ' distinct * from [MainDBtblADDomains]", which matches the table name cleared above. The
        ' MDB branch uses plain tblADDomains and does not read this prefix.
        If (BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            SQLServer = "MainDB"
        End If

        ' Only loads that use the "greencomputer" image key record the time in
        ' mGlob.TreeLastRefreshed.
        If AStr_SelPict = "greencomputer" Then
            mGlob.TreeLastRefreshed = DateAndTime.Now
        End If

        ' Called before the connection is opened, so whatever this call writes to the domain table
        ' is already there when the table is read below.
        LoadADDomainList()

        ' For SQL, AConnect is passed uninitialised and OpenDBConnectionEx receives it ByRef.
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            AConnect = CreateObject("ADODB.Connection")
            ARecordset = CreateObject("ADODB.Recordset")
            ABOK = mGlob.OpenConnection(AConnect, mGlob.CurrentPath("ArkMain.lst", True))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ABOK = mGlob.OpenDBConnectionEx(AConnect, "NTFSSecurityAuditor-" & My.Computer.Name)
        End If

        ' ABOK stays False if the store could not be opened or BackEndDatabase is neither option,
        ' and the function then returns False.
        If ABOK Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ABContinue = mGlob.OpenRecordSet(ARecordset, "Select distinct * from tblADDomains", AConnect, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Distinct collapses identical rows, so a domain stored twice gives one pass of
                ' the loop.
                ABContinue = mGlob.OpenRecordsetEx(AConnect, ARecordset, "Select distinct * from [" & SQLServer & "tblADDomains]")
            End If
            If ABContinue Then
                ' The loop does nothing when the table is empty, and the function still returns
                ' True.
                While Not ARecordset.EOF
                    If ABWithRoot Then
                        ' With ABWithRoot the tree must already have a root node. If it has none,
                        ' Nodes(0) raises an error, the code jumps to L1 and the function returns
                        ' False. The domain name is used as both the node key and its text, and
                        ' ContainsKey stops the same key from being added twice.
                        If Not ATree.Nodes(0).Nodes.ContainsKey(ARecordset("Domain Name").Value) Then
                            ANodeDomain = ATree.Nodes(0).Nodes.Add(ARecordset("Domain Name").Value, ARecordset("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            ANodeDomain = ATree.Nodes(0).Nodes(CStr(ARecordset("Domain Name").Value))
                        End If
                    Else
                        If Not ATree.Nodes.ContainsKey(ARecordset("Domain Name").Value) Then
                            ANodeDomain = ATree.Nodes.Add(ARecordset("Domain Name").Value, ARecordset("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            ANodeDomain = ATree.Nodes(CStr(ARecordset("Domain Name").Value))
                        End If
                    End If
                    ' Unless only domains are wanted, each domain gets one placeholder child so it
                    ' shows an expand mark. The key check keeps a reload from adding a second
                    ' placeholder.
                    If Not ABOnlyDomains Then
                        If Not ANodeDomain.Nodes.ContainsKey("Searching computers...") Then
                            ANodeDomain.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        ' On the form named frmChooseComputers the key becomes "D" plus the domain
                        ' name; for example, CORP becomes DCORP. FindForm returns Nothing for a
                        ' tree that is not on a form, and the access then raises an error that
                        ' leads to L1.
                        If ATree.FindForm.Name = "frmChooseComputers" Then
                            ANodeDomain.Name = "D" & ANodeDomain.Text
                        End If
                    Else
                        ' When only domains are wanted, the key is set back to the plain domain
                        ' text.
                        ANodeDomain.Name = ANodeDomain.Text
                    End If
                    ARecordset.MoveNext()
                End While
            End If
        Else
            ' The store could not be opened, so no nodes are added.
            GetDomainsAD = False
        End If
' Normal end and the error path both reach this cleanup. Any back end other than MDB is closed
' with the Ex routines.
L0:     If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(ARecordset, True)
        Else
            mGlob.CloseRecordsetEx(ARecordset)
        End If
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(AConnect)
        Else
            mGlob.CloseDBConnectionEx(AConnect)

        End If

        Exit Function
' Logged under "NTFS AUDTIOR-mGlob" rather than MODULE_NAME, so a log search by MODULE_NAME will
' not show these entries.
L1:     mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsAD")
        GetDomainsAD = False
        ' Resume clears the error and jumps back to L0, so the recordset and connection are still
        ' closed after a failure. The caller also gets False.
        Resume L0

    End Function

#End Region 'Function GetDomainsAD

    ''' **********************************
    ''' Purpose       : Function used to load all the available domains into the
    '''                 tblADDomains table.
    ''' *********************************

    Public Shared Sub LoadADDomainList_temp()
        ' A DirectoryEntry created without a path. Its Path is set to the WinNT root further down.
        Dim objDomain As New DirectoryEntry
        Dim AConnect As Object = Nothing
        Dim ARecordset As Object = Nothing
        Dim ABOK As Boolean = False
        Dim ABContinue As Boolean = False
        Dim ChildDomain As DirectoryEntry

        Try
            If (BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                AConnect = CreateObject("ADODB.Connection")
                ARecordset = CreateObject("ADODB.Recordset")
                ABOK = mGlob.OpenConnection(AConnect, mGlob.CurrentPath("ARKMain.lst", True))
            ElseIf (BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                ABOK = mGlob.OpenDBConnectionEx(AConnect, "NTFSSecurityAuditor-" & My.Computer.Name)
            End If
            If ABOK Then
                If (BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    ' The condition 1=2 matches no row, so the recordset opens empty but carries
                    ' the table's columns, ready for AddNew. Optimistic locking allows the updates
                    ' below.
                    ABContinue = mGlob.OpenRecordSet(ARecordset, "select * from [tblADDomains] where 1=2", AConnect, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
                ElseIf (BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    ' The SQL table name carries the MainDB prefix, matching the name GetDomainsAD
                    ' reads.
                    ABContinue = mGlob.OpenRecordsetEx(AConnect, ARecordset, "select * from [" & "MainDBtblADDomains" & "] where 1=2")
                End If
                ' Existing rows are not removed first, so running this twice stores each domain
                ' twice. The distinct read in GetDomainsAD collapses such repeats.
                If ABContinue Then
                    ' The WinNT provider root lists the domains and workgroups visible to this
                    ' machine as its children.
                    objDomain.Path = "WinNT:"
                    For Each ChildDomain In objDomain.Children
                        ' Only entries whose schema class is Domain are stored, and unnamed ones
                        ' are skipped.
                        If ChildDomain.SchemaClassName = "Domain" Then
                            If Not String.IsNullOrEmpty(ChildDomain.Name) Then
                                ' Each domain becomes its own row, written to the store by Update
                                ' before the next child is read.
                                ARecordset.Addnew()
                                ARecordset("Domain Name") = ChildDomain.Name
                                ARecordset.Update()
                            End If
                        End If
                        ' Every child is disposed as soon as it has been checked, including those
                        ' that are not domains.
                        ChildDomain.Dispose()
                    Next
                End If
                ' The recordset is closed only when the connection opened. The connection close
                ' below runs in either case.
                If (BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(ARecordset, True)
                Else
                    mGlob.CloseRecordsetEx(ARecordset)
                End If
            End If
            If (BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(AConnect)
            Else
                mGlob.CloseDBConnectionEx(AConnect)
            End If
        Catch ex As Exception
            ' After logging, the close routines for the current back end run, whatever point the
            ' failure came from, and the error is not rethrown.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainList_temp")
            If (BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.CloseRecordset(ARecordset, True)
                mGlob.CloseConnection(AConnect)
            Else
                mGlob.CloseRecordsetEx(ARecordset)
                mGlob.CloseDBConnectionEx(AConnect)
            End If
        Finally
            ' These lines drop the local references and release the directory entries. The
            ' objects were closed through mGlob above or in the Catch block.
            If ChildDomain IsNot Nothing Then
                ChildDomain.Dispose()
            End If
            objDomain.Dispose()
            If AConnect IsNot Nothing Then
                AConnect = Nothing
            End If
            If ARecordset IsNot Nothing Then
                ARecordset = Nothing
            End If
        End Try
    End Sub

#End Region 'Functions

End Class
