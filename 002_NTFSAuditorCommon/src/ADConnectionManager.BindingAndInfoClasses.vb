' Connects to an Active Directory domain through its primary domain controller, fills a tree view
' with the domain list cached in the backend database, and defines plain data holders for audit
' options, share entries and per-connection settings. MakeBindingWithoutDCName resolves the
' controller name, binds over LDAP, then asks that server for its forest name, and reports each
' failure in a message box and the log. GetADDomainsEXWithSeperator reads the cached domain table
' from the MDB file or the SQL database chosen by BackEndDatabase, and adds one keyed node per
' domain under a shared "Domains" group node. ConnectAsInfo keeps its fields private and exposes
' them only through GetInfo and SetInfo, keyed by ConnectionManager.ConMGRPropertyEnum.
Option Explicit On

Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ADConnectionManager
    ''' <summary>
    ''' Signature for a callback that receives a target grid and the cell values of one row.
    ''' </summary>
    Public Delegate Sub AddGridViewRowCallBack(ByVal ContentGrid As DataGridView, ByVal values As Object())


    ''' <summary>
    ''' Finds the primary domain controller of strDomainName and binds to it over LDAP; on success
    ''' it returns True and writes the forest name to strCuurentForestName. With IsLocal, both the
    ''' bind and the forest lookup use the account the program runs as, and Username and Password
    ''' are ignored. Every failure shows a message, owned by ParentWindow when one is given, and
    ''' returns False, leaving the ByRef forest name untouched.
    ''' </summary>
    Public Shared Function MakeBindingWithoutDCName(ByVal strDomainName As String, ByVal Username As String, _
   ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As System.Windows.Forms.IWin32Window = Nothing, Optional ByRef strCuurentForestName As String = Nothing) As Boolean

        ' Becomes True only after Forest.GetForest succeeds; every other path leaves it False or
        ' forces it False.
        Dim mStatus As Boolean = False
        Dim mDoMain As New DirectoryEntry
        Dim mDCName As String = String.Empty
        Try


            ' mDCName was just set empty, so the controller lookup runs on every call.
            If String.IsNullOrEmpty(mDCName) Then
                mDCName = mGlob.GetPDCName(strDomainName, False)
                If Not String.IsNullOrEmpty(mDCName) Then
                    mDCName = mDCName.Replace("\\", "").Trim()
                End If
            End If

            If String.IsNullOrEmpty(mDCName) Then
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                ' Exit Try skips the Catch block, so an unresolvable domain is reported once, is
                ' not logged, and returns False.
                Exit Try
            End If

            ' With credentials the entry binds as Username; without them it binds as the account
            ' the program runs as.
            If Not IsLocal Then

                If Not String.IsNullOrEmpty(mDCName) Then
                    mDoMain = New DirectoryEntry("LDAP://" & mDCName, Username, Password)
                End If
            Else

                If Not String.IsNullOrEmpty(mDCName) Then
                    mDoMain = New DirectoryEntry("LDAP://" & mDCName)
                End If

            End If
            If Not mDoMain Is Nothing Then
                ' Reading Guid forces the lazily binding DirectoryEntry to contact the server, so
                ' a wrong server or bad credentials throw here and land in the Catch block instead
                ' of returning True.
                If Not mDoMain.Guid.ToString() Is Nothing Then
                    If Not String.IsNullOrEmpty(mDoMain.Guid.ToString()) Then
                        ' A DirectoryServer context aimed at the same controller, with the same
                        ' choice of credentials, lets Forest.GetForest ask that server which
                        ' forest it belongs to.
                        Dim mMyCtx As DirectoryContext
                        If Not IsLocal Then
                            mMyCtx = New DirectoryContext(DirectoryContextType.DirectoryServer, mDCName, Username, Password)
                        Else
                            mMyCtx = New DirectoryContext(DirectoryContextType.DirectoryServer, mDCName)
                        End If
                        Dim mForest As Forest
                        ' GetForest also contacts the server, so a failure here is caught the same
                        ' way and the forest name is not written.
                        mForest = Forest.GetForest(mMyCtx)
                        strCuurentForestName = mForest.Name
                        mStatus = True
                    End If
                End If
            End If
        Catch objError As Exception
            ' Err.Number is taken from the caught exception. One known code gets the same
            ' domain-missing text as the lookup failure, a second gets a logon failure text, and
            ' any other error shows the exception's own message.
            If Err.Number = -2147467259 Then

                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf Err.Number = -2147023677 Then
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Logon failure : unknown username or bad password", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                If String.IsNullOrEmpty(mDCName) Then

                    Dim strDomainControler = String.Empty
                    strDomainControler = mDCName

                    If Not String.IsNullOrEmpty(strDomainControler) Then
                        Dim remoteName As String = "\\" & strDomainControler
                        mStatus = WindowsNetwork.Mpr.WNetCancelConnection2(remoteName, 0, True)
                    End If

                End If
            Else
                If ParentWindow IsNot Nothing Then
                    MessageBox.Show(ParentWindow, objError.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(objError.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            ' Every caught error is logged with the domain name, and the status is forced to False
            ' whatever the branches above set.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBindingWithoutDCName for domain=" & strDomainName)
            mStatus = False
        End Try
        Return mStatus
    End Function

    ''' <summary>
    ''' Fills strUserName and strPassword for strDomainName. The user name lookup runs first because
    ''' its ByRef result is passed into the credentials lookup. Errors are logged and swallowed, so
    ''' the caller may get back values that are unchanged or that hold only the user name.
    ''' </summary>
    Public Shared Sub GetUserNamePasswordForDomain(ByVal strDomainName As String, ByRef strUserName As String, ByRef strPassword As String)

        Dim IsDefault As Boolean = False
        Try
            FindUserNameFromConnectionTable(strDomainName, strUserName, IsDefault)
            FindCredentailsOfConnectionManager(strDomainName, strUserName, strPassword)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetUserNamePasswordForDomain")
        End Try
    End Sub


    ''' <summary>
    ''' Adds one node per domain from the cached domain table to ATree, under a bold group node
    ''' keyed "Slash" and shown as "Domains". ABWithRoot places that group under the tree's first
    ''' top level node, which must then already exist; otherwise the group becomes a top level node.
    ''' ABOnlyDomains leaves domain nodes without children. The result is True on every path, since
    ''' errors only reach the log.
    ''' </summary>
    Public Shared Function GetADDomainsEXWithSeperator(ByRef ATree As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        ' Any runtime error jumps to L1, which logs it and resumes at L0, so the recordset and
        ' connection are still closed.
        On Error GoTo L1
        Dim mStr_ProgConString As Object = Nothing
        Dim mObjRs As Object = Nothing
        Dim mDomainNode As New System.Windows.Forms.TreeNode
        Dim mMainNode As New System.Windows.Forms.TreeNode
        Dim mstatus As Boolean
        Dim mstatus1 As Boolean = False
        GetADDomainsEXWithSeperator = True

        ' A forced refresh empties the cached domain and server tables of the active backend
        ' before LoadADDomainList is called and the domain table is read. The SQL database name
        ' joins a fixed prefix with the local computer name.
        If ABForced Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblADDomains", CurrentPath("ARKMain.lst", True), "")
                Zap("tblADServers", CurrentPath("ARKMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityAuditor-" & My.Computer.Name, "")
            End If
        End If

        Dim tblprefix = String.Empty

        ' SQL table names carry a "MainDB" prefix, so the SQL query reads "[MainDBtblADDomains]",
        ' while the MDB file uses the bare name tblADDomains.
        If BackEndDatabase = mGlob.DatabaseOption.SQL Then
            tblprefix = "MainDB"
        End If


        LoadADDomainList()
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mStr_ProgConString = CreateObject("ADODB.Connection")
            mObjRs = CreateObject("ADODB.Recordset")

            mstatus1 = OpenConnection(mStr_ProgConString, CurrentPath("ArkMain.lst", True))
        ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
            mstatus1 = OpenDBConnectionEx(mStr_ProgConString, "NTFSSecurityAuditor-" & My.Computer.Name)
        End If
        ' If the connection or the query fails, the tree is left as it was and the cleanup at L0
        ' still runs.
        If mstatus1 Then
            If BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mstatus = OpenRecordSet(mObjRs, "Select distinct * from tblADDomains", mStr_ProgConString, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.DatabaseOption.SQL Then
                mstatus = OpenRecordsetEx(mStr_ProgConString, mObjRs, "Select distinct * from [" & tblprefix & "tblADDomains]")
            End If
            If mstatus Then
                ' The distinct query is read forward only, and each row yields at most one domain
                ' node.
                Do While Not mObjRs.EOF

                    If ABWithRoot Then

                        ' The group node is found by its key, so it is created once and reused on
                        ' later rows and later calls.
                        If Not ATree.Nodes(0).Nodes.ContainsKey("Slash") Then
                            mMainNode = ATree.Nodes(0).Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)
                            mMainNode.ImageKey = "dots"
                            mMainNode.SelectedImageKey = "dots"
                            mMainNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            mMainNode.Text += ""
                        End If

                        ' Domain nodes are keyed by domain name, so a domain already in the tree
                        ' is reused rather than added twice; for example, a second "CORP" row
                        ' finds the node added for the first.
                        If Not ATree.Nodes(0).Nodes("Slash").Nodes.ContainsKey(mObjRs("Domain Name").Value) Then
                            mDomainNode = ATree.Nodes(0).Nodes("Slash").Nodes.Add(mObjRs("Domain Name").Value, mObjRs("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            mDomainNode = ATree.Nodes(0).Nodes("Slash").Nodes(CStr(mObjRs("Domain Name").Value))
                        End If
                    Else

                        If Not ATree.Nodes.ContainsKey("Slash") Then
                            mMainNode = ATree.Nodes.Add("Slash", "Domains", AStr_SelPict, AStr_SelPict)
                            mMainNode.ImageKey = "dots"
                            mMainNode.SelectedImageKey = "dots"
                            mMainNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            mMainNode.Text += ""
                        End If

                        If Not ATree.Nodes("Slash").Nodes.ContainsKey(mObjRs("Domain Name").Value) Then
                            mDomainNode = ATree.Nodes("Slash").Nodes.Add(mObjRs("Domain Name").Value, mObjRs("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        Else
                            mDomainNode = ATree.Nodes("Slash").Nodes(CStr(mObjRs("Domain Name").Value))
                        End If
                    End If
                    ' The placeholder child is added only once per domain node and uses the
                    ' "torch" image.
                    If Not ABOnlyDomains Then
                        If Not mDomainNode.Nodes.ContainsKey("Searching computers...") Then
                            mDomainNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        ' On the frmChooseComputers form the node Name, which is also its lookup
                        ' key, gets a "D" prefix, so "CORP" becomes "DCORP".
                        If ATree.FindForm().Name = "frmChooseComputers" Then
                            mDomainNode.Name = "D" & mDomainNode.Text
                        End If
                    Else
                        ' With domains only, Name is set to the displayed text, which matches the
                        ' key the node was added with.
                        mDomainNode.Name = mDomainNode.Text
                    End If

                    mObjRs.MoveNext()
                Loop
            End If
        End If

' Reached both after the loop and through Resume L0 from the error handler; each backend has its
' own close routines.
L0:
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(mObjRs, True)
        Else
            CloseRecordsetEx(mObjRs)
        End If
        If BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(mStr_ProgConString)
        Else
            CloseDBConnectionEx(mStr_ProgConString)
        End If
        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainex")
        Resume L0
    End Function
End Class

''' <summary>
''' Carries the options of one audit request, such as the user and permission filters, the shares to
''' scan and the report identity. Strings start empty and lists start as new empty lists, so none of
''' them is Nothing unless a caller assigns it.
''' </summary>
Public Class AuditInfoSelection

    Public Property IsAll() As Boolean
        Get
            Return blnIsAll
        End Get

        Set(ByVal value As Boolean)
            blnIsAll = value
        End Set
    End Property

    Public Property IncludeFiles() As Boolean
        Get
            Return blnIncludeFiles
        End Get

        Set(ByVal value As Boolean)
            blnIncludeFiles = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0, because intInheritedMode has no initializer.
    ''' </summary>
    Public Property InheritanceMode() As Integer
        Get
            Return intInheritedMode
        End Get

        Set(ByVal value As Integer)
            intInheritedMode = value
        End Set
    End Property

    Public Property ErroLogFilePath() As String
        Get
            Return ErroLogFilePath_Priv
        End Get

        Set(ByVal value As String)
            ErroLogFilePath_Priv = value
        End Set
    End Property


    Public Property IsExactPermissions() As Boolean
        Get
            Return IsExactPermissions_Priv
        End Get

        Set(ByVal value As Boolean)
            IsExactPermissions_Priv = value
        End Set
    End Property

    Public Property ReportID() As String
        Get
            Return ReportID_Priv
        End Get

        Set(ByVal value As String)
            ReportID_Priv = value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return strAppPath
        End Get

        Set(ByVal value As String)
            strAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored list itself, so a caller that adds to it changes this object's
    ''' contents; the setter replaces the list object.
    ''' </summary>
    Public Property UserList() As List(Of String)
        Get
            Return mListOfUserList
        End Get
        Set(ByVal value As List(Of String))
            mListOfUserList = value
        End Set
    End Property

    Public Property Permissions() As List(Of String)
        Get
            Return mLiOfPermissions
        End Get
        Set(ByVal value As List(Of String))
            mLiOfPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, so callers can Add to ShareWrapper without creating one first.
    ''' </summary>
    Private mListOfShareFolderWrapper As List(Of ShareFolderWrapper) = New List(Of ShareFolderWrapper)


    ''' <summary>
    ''' This stores List of Shares or share level folders
    ''' </summary>
    Public Property ShareWrapper() As List(Of ShareFolderWrapper)
        Get
            Return mListOfShareFolderWrapper
        End Get

        Set(ByVal value As List(Of ShareFolderWrapper))
            mListOfShareFolderWrapper = value
        End Set
    End Property


    ''' <summary>
    ''' IsFailure and IsSuccess are separate flags, and nothing in this class keeps them from both
    ''' being True.
    ''' </summary>
    Public Property IsFailure() As Boolean
        Get
            Return blnIsFailure
        End Get
        Set(ByVal value As Boolean)
            blnIsFailure = value
        End Set
    End Property


    Public Property IsSuccess() As Boolean
        Get
            Return blnIsSuccess
        End Get
        Set(ByVal value As Boolean)
            blnIsSuccess = value
        End Set
    End Property


    Public Property ReportDescription() As String
        Get
            Return strReportDescription
        End Get

        Set(ByVal value As String)
            strReportDescription = value
        End Set
    End Property


    Public Property ReportName() As String
        Get
            Return strReportName
        End Get

        Set(ByVal value As String)
            strReportName = value
        End Set
    End Property


    Private blnIsAll As Boolean
    Private blnIncludeFiles As Boolean = False

    Private intInheritedMode As Integer
    Private ErroLogFilePath_Priv As String = String.Empty
    Private IsExactPermissions_Priv As Boolean = False
    Private ReportID_Priv As String = String.Empty

    Private strReportName As String = String.Empty
    Private strReportDescription As String = String.Empty
    Private blnIsSuccess As Boolean = False
    Private blnIsFailure As Boolean = False

    Private strAppPath As String = String.Empty
    Private mLiOfPermissions As New List(Of String)

    Private mListOfUserList As New List(Of String)
End Class


''' <summary>
''' Holds one share or share level folder entry: the share name, its domain and server, and a level
''' number that defaults to 0, while the strings default to empty.
''' </summary>
Public Class ShareFolderWrapper

    Public Property ShareFolderLevel() As Long
        Get
            Return ShareFolderLevel_Priv
        End Get

        Set(ByVal value As Long)
            ShareFolderLevel_Priv = value
        End Set
    End Property

    Public Property ShareName() As String
        Get
            Return ShareName_Priv
        End Get
        Set(ByVal value As String)
            ShareName_Priv = value
        End Set
    End Property


    Public Property DomainName() As String
        Get
            Return DomainName_Priv
        End Get

        Set(ByVal value As String)
            DomainName_Priv = value
        End Set
    End Property


    Public Property ServerName() As String
        Get
            Return ServerName_Priv
        End Get
        Set(ByVal value As String)
            ServerName_Priv = value
        End Set
    End Property

    Private ShareName_Priv As String = String.Empty
    Private DomainName_Priv As String = String.Empty
    Private ServerName_Priv As String = String.Empty
    Private ShareFolderLevel_Priv As Long
End Class

''' <summary>
''' Stores the settings and last error of one connection. Every property is private, so outside code
''' reads and writes them only through GetInfo and SetInfo with a ConMGRPropertyEnum key. The ProgId
''' attribute names the class "ConnectAsInfo_NET.ConnectAsInfo" for COM clients.
''' </summary>
<System.Runtime.InteropServices.ProgId("ConnectAsInfo_NET.ConnectAsInfo")> _
Public Class ConnectAsInfo

    Private mConnectionStatus As ConnectionManager.ConMGRConnectionStatusEnum

    Private mConnectionName As String

    Private mConnectionType As String

    Private mUsername As String

    ''' <summary>
    ''' Read and written through the ConMgrPropertyLoginCanceled key.
    ''' </summary>
    Private mUseCurDosCred As Boolean

    Private mPassword As String

    Private mDomain As String

    Private mConnectionState As Integer

    Private mUserDescription As String

    ''' <summary>
    ''' Read once: the getter returns the stored text and then clears it, so a second GetInfo for
    ''' LastConnectionErrorDesc returns Nothing until SetInfo stores a new value.
    ''' </summary>
    Private Property UserDescription() As String
        Get
            UserDescription = mUserDescription

            mUserDescription = Nothing
        End Get
        Set(ByVal value As String)

            mUserDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Read once, like UserDescription. Assigning Nothing to an Integer stores 0, so after SetInfo
    ''' stores 5 the first GetInfo for LastConnectionError returns 5 and the next returns 0.
    ''' </summary>
    Private Property ConnectionState() As Integer
        Get
            ConnectionState = mConnectionState

            mConnectionState = Nothing
        End Get
        Set(ByVal value As Integer)

            mConnectionState = value
        End Set
    End Property

    Private Property UseCurDosCred() As Boolean
        Get
            UseCurDosCred = mUseCurDosCred
        End Get
        Set(ByVal value As Boolean)

            mUseCurDosCred = value
        End Set
    End Property

    Private Property ConnectionName() As String
        Get
            ConnectionName = mConnectionName
        End Get

        Set(ByVal value As String)

            mConnectionName = value
        End Set
    End Property

    Private Property ConnectionType() As String
        Get

            ConnectionType = mConnectionType
        End Get

        Set(ByVal value As String)

            mConnectionType = value
        End Set
    End Property

    Private Property Username() As String
        Get

            Username = mUsername
        End Get
        Set(ByVal value As String)

            mUsername = value
        End Set
    End Property

    Private Property Password() As String
        Get
            Password = mPassword
        End Get
        Set(ByVal value As String)

            mPassword = value
        End Set
    End Property

    Private Property Domain() As String
        Get
            Domain = mDomain
        End Get
        Set(ByVal value As String)

            mDomain = value
        End Set
    End Property

    Private Property ConnectionStatus() As ConnectionManager.ConMGRConnectionStatusEnum

        Get

            ConnectionStatus = mConnectionStatus
        End Get

        Set(ByVal value As ConnectionManager.ConMGRConnectionStatusEnum)

            mConnectionStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the field mapped to PropertyName. Some keys map to fields with other names; for
    ''' example, HostName returns ConnectionType and LoginCanceled returns UseCurDosCred. A key with
    ''' no case returns Nothing, and the two last-error keys clear their value as they read it.
    ''' </summary>
    Public Function GetInfo(ByRef PropertyName As ConnectionManager.ConMGRPropertyEnum) As Object

        Dim PropValue As Object = Nothing

        Select Case PropertyName

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyConnectionID

                PropValue = ConnectionName
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyHostName

                PropValue = ConnectionType
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyUserName

                PropValue = Username
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyPassword

                PropValue = Password

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyConnectionStatus

                PropValue = ConnectionStatus

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLoginCanceled

                PropValue = UseCurDosCred

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyDomainName

                PropValue = Domain

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError

                PropValue = ConnectionState

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc
                PropValue = UserDescription
        End Select

        Return PropValue
    End Function

    ''' <summary>
    ''' Converts varPropValue to each field's type with CStr, CInt, CBool or CType, so a value that
    ''' cannot be converted throws to the caller. Keys without a case are ignored.
    ''' </summary>
    Public Sub SetInfo(ByRef PropertyName As ConnectionManager.ConMGRPropertyEnum, ByRef varPropValue As Object)

        Select Case PropertyName

            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyConnectionID

                ConnectionName = CStr(varPropValue)
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyHostName

                ConnectionType = CStr(varPropValue)
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyUserName

                Username = CStr(varPropValue)
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyPassword

                Password = CStr(varPropValue)
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyConnectionStatus

                ConnectionStatus = CType(varPropValue, ConnectionManager.ConMGRConnectionStatusEnum)
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLoginCanceled

                UseCurDosCred = CBool(varPropValue)
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyDomainName

                Domain = CStr(varPropValue)
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError

                ConnectionState = CInt(varPropValue)
            Case ConnectionManager.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc

                UserDescription = CStr(varPropValue)
        End Select
    End Sub

    ''' <summary>
    ''' Resets the connection fields and marks the status as NotConnected. The last-error fields are
    ''' not touched here and keep their defaults of 0 and Nothing on a new instance.
    ''' </summary>
    Private Sub ConnectAsInfo_NET_Initialize()

        mConnectionName = Nothing
        mConnectionType = Nothing
        mUsername = Nothing
        mPassword = Nothing
        mUseCurDosCred = False
        mDomain = Nothing
        mConnectionStatus = ConnectionManager.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
    End Sub

    ''' <summary>
    ''' Runs the reset, so every new instance starts as not connected rather than with whatever
    ''' status value 0 stands for.
    ''' </summary>
    Public Sub New()
        ConnectAsInfo_NET_Initialize()
    End Sub

End Class
