' Enumerates the group and user objects returned by an LDAP search against a directory server,
' resolves each object's SID to a domain\name string and writes one row per resolved account into
' an accounts table of the enumeration database. CollectObjects stores the server, domain and
' credentials and opens a processing dialog with this object as its data collector. Prepare runs
' EnumerateObjects, closes the dialog and records a completed or canceled status for the run.
' EnumerateObjects may first swap in credentials held by the connection manager, then calls
' EnumerateGroups before EnumerateUsers; both page through search results and poll a cancel flag
' that the dialog's cancel event sets.
Imports System.Runtime.InteropServices
Imports System.DirectoryServices
Imports System.Security.Principal
Imports NTFSAuditorCommon
Imports NTFSAuditorAD

''' <summary>
''' Holds the server, domain, credentials and dialog as fields so the separate calls of one
''' collection run share them.
''' </summary>
Public Class ADObjectEnumeration
    ' trace constants
    Private Const cstrModuleName As String = "ADObjectEnumeration"

    ' Specifies an enumeration of object classes
    Private Const cstrUserGroupObjectClass As String = "Enumeration-UserGroupsDC"
    ''' <summary>
    ''' Same text that TranslateAccountSidwithouttype stores, as a literal, when a SID resolves to
    ''' no name.
    ''' </summary>
    Private Const UNKNOWN_ACCOUNT As String = "Unknown Account"

    ' instance path of the application
    Private mstrAppPath As String

    ' file to write error information
    Private mstrErrorLogFile As String = String.Empty

    ' domain name to fetch objects from
    Private mstrSearchDomainName As String

    ' server name to fetch objects from
    Private mstrSearchServerName As String = String.Empty

    ' specifies if Cancel is pressed
    Private mblnCancelEnumeration As Boolean

    ' specifies if report collection is complete
    Private mblnReportCollectionComplete As Boolean
    ''' <summary>
    ''' Declared WithEvents so the cancel handler below is attached; CollectObjects creates it, so
    ''' CollectObjects must run before Prepare or the enumerate methods, which call it with no null
    ''' check.
    ''' </summary>
    Private WithEvents objProcessingDlg As ProcessingDialog

    'specifies the collection method for active directory
    Private mstrCollectionMethod As String = String.Empty

    ' indicates if the enumeration is from a command console
    Private mstrIsInteractive As String = String.Empty

    Private mobjConnection As Object

    ' the connection object passed by the reporting protion of the software
    Private mobjConMGR As Object

    ' level to search for sub groups
    Private mintSubGroupLevel As Integer

    ' specifies the mainwindow handle so that the connection manager can be nonmodal to it
    Private mlngMainWindowHandle As Long

    ''' <summary>
    ''' Written by HasRights on every call, and again by EnumerateObjects on the non-interactive
    ''' path.
    ''' </summary>
    Private mblnHasRights As Boolean = False

    ''' <summary>
    ''' Set by CollectObjects and possibly replaced by EnumerateObjects with connection-manager
    ''' values; when this and the password are both empty, the LDAP binds use the current process
    ''' credentials.
    ''' </summary>
    Private mstrLoginUserName As String
    Private mstrPassword As String

    ''' <summary>
    ''' Logon type value 1 of the Win32 LogonUser API.
    ''' </summary>
    Private Const LOGON32_LOGON_INTERACTIVE As Long = 1

    ' An ennumeration for SID name
    Public Enum SID_USE
        SidTypeUser = 1
        SidTypeGroup
        SidTypeDomain
        SidTypeAlias
        SidTypeWellKnownGroup
        SidTypeDeletedAccount
        SidTypeInvalid
        SidTypeUnknown
        SidTypeComputer
    End Enum


    ' Specifies the structure that contains information about the donain controller selection
    Private Structure DOMAIN_CONTROLLER_INFO
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainControllerAddress As String
        <MarshalAs(UnmanagedType.U4)> Public DomainControllerAddressType As DS_INET
        Public DomainGuid As System.Guid
        <MarshalAs(UnmanagedType.LPWStr)> Public DomainName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public DnsForestName As String
        <MarshalAs(UnmanagedType.U4)> Public Flags As DS_FLAGS
        <MarshalAs(UnmanagedType.LPWStr)> Public DcSiteName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public ClientSiteName As String
    End Structure

    ' Specifies the type of network address in the DOMAIN_CONTROLLER_INFO structure
    Private Enum DS_INET As UInteger
        DS_INET_ADDRESS = 1
        DS_NETBIOS_ADDRESS
    End Enum

    ' Specifies flags used to describe the domain controller
    Private Enum DS_FLAGS
        DS_FLAGS_NONE = &H0
        DS_FORCE_REDISCOVERY = &H1
        DS_DIRECTORY_SERVICE_REQUIRED = &H10
        DS_DIRECTORY_SERVICE_PREFERRED = &H20
        DS_GC_SERVER_REQUIRED = &H40
        DS_PDC_REQUIRED = &H80
        DS_BACKGROUND_ONLY = &H100
        DS_IP_REQUIRED = &H200
        DS_KDC_REQUIRED = &H400
        DS_TIMESERV_REQUIRED = &H800
        DS_WRITABLE_REQUIRED = &H1000
        DS_GOOD_TIMESERV_PREFERRED = &H2000
        DS_AVOID_SELF = &H4000
        DS_ONLY_LDAP_NEEDED = &H8000
        DS_IS_FLAT_NAME = &H10000
        DS_IS_DNS_NAME = &H20000
        DS_RETURN_DNS_NAME = &H40000000
        DS_RETURN_FLAT_NAME = &H80000000
    End Enum

    'Jan2009 ENH008
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure LOCALGROUP_MEMBERS_INFO_3
        Public strname As String
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure LOCALGROUP_USERS_INFO_0
        Public GroupName As String
    End Structure
    'End ENH008

    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal value As Object)
            ' Only stored here; EnumerateObjects uses it on the interactive path.
            mobjConMGR = value
        End Set
    End Property

    ' determines if the IsIntegartive string was set to Y by the command line parsed
    Public Property IsInteractive() As String
        Get
            Return mstrIsInteractive
        End Get
        Set(ByVal Value As String)
            mstrIsInteractive = Value
        End Set
    End Property

    ' the windows handle to execute the operation in
    Public Property MainWindowHandle() As Integer
        Get
            Return mlngMainWindowHandle
        End Get
        Set(ByVal Value As Integer)
            mlngMainWindowHandle = Value
        End Set
    End Property

    ' get sets the instance path for the dll to get access to 
    ' the configuration dat in ini file and resource dll 
    Public Property AppPath() As String
        Get
            Return mstrAppPath
        End Get
        Set(ByVal Value As String)
            ' Classes that read modGlobal.gstrAppPath see the same path.
            mstrAppPath = Value
            ' store the same in the global settings
            modGlobal.gstrAppPath = Value
        End Set
    End Property

    ' set the log file where the information that is not encountered
    Public WriteOnly Property ErrorLogFileName() As String
        Set(ByVal Value As String)
            ' Kept in a field only; the logging calls shown here do not pass it.
            mstrErrorLogFile = Value
        End Set
    End Property
    'Jan2009 ENH008
    Private Function TranslateAccountSidwithouttype(ByVal strSid As String, ByVal strMachine As String, ByRef MresolvedName As String) As Boolean
        ' 101 bytes exceed the largest binary SID length of 68 bytes, so GetBinaryForm always fits
        ' at offset 0.
        Dim sid As Byte() = New Byte(100) {}
        Dim status As Long
        Dim user, domain As String
        Dim dwUserLength, dwDomainLength As Integer
        Dim strAccName As String = ""
        status = 0
        dwUserLength = 0
        dwDomainLength = 0
        Dim sidNameUse As Long
        user = String.Empty
        domain = String.Empty
        Try

            ' Throws on text that is not a valid SID string; the catch then logs and MresolvedName
            ' keeps the caller's previous value, because it is cleared only after this line.
            Dim strSidinStr As SecurityIdentifier = New SecurityIdentifier(strSid)
            MresolvedName = ""
            strSidinStr.GetBinaryForm(sid, 0)

            ' First lookup passes zero buffer lengths so the API reports the required name and
            ' domain lengths through the ByRef arguments.
            status = LookupAccountSid(strMachine, sid, user, dwUserLength, domain, dwDomainLength, sidNameUse)
            ' Buffers are filled with spaces one character longer than reported, leaving room for
            ' the terminator.
            user = StrDup(dwUserLength + 1, " ")
            domain = StrDup(dwDomainLength + 1, " ")
            ' Second lookup fills the buffers and, on success, sets the lengths to the characters
            ' written, which the Substring calls below then cut to.
            status = LookupAccountSid(strMachine, sid, user, dwUserLength, domain, dwDomainLength, sidNameUse)
            strAccName = domain.Substring(0, dwDomainLength) + "\" + user.Substring(0, dwUserLength)
            ' An empty domain gives a leading backslash; e.g. "\name1" loses every backslash and
            ' becomes "name1". If both parts are empty the result "\" becomes an empty string and
            ' falls to "Unknown Account".
            If strAccName.StartsWith("\") Then
                strAccName = Trim(strAccName.Replace("\", ""))
            End If
            If String.IsNullOrEmpty(strAccName) Then
                MresolvedName = "Unknown Account"
            Else
                MresolvedName = strAccName
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, cstrModuleName, "TranslateAccountSidwithouttype")
            strAccName = ""
        End Try
    End Function
    'End ENH008
    Public Sub CollectObjects(ByVal strServerName As String, ByVal strDomainName As String, ByVal strUserName As String, _
                              ByVal strPassword As String)
        On Error GoTo ErrHandler
        mstrSearchServerName = strServerName
        mstrSearchDomainName = strDomainName
        mstrLoginUserName = strUserName
        mstrPassword = strPassword

        mstrCollectionMethod = "DCGROUPS"
        objProcessingDlg = New ProcessingDialog
        Dim frmNew As New frmProgressDialog
        frmNew.Text = "Working"
        objProcessingDlg.ProgressDialog = frmNew
        objProcessingDlg.ShowProgressBar(False)
        ' Gives the dialog a reference back to this object as its data collector.
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.ShowDialog()
        Exit Sub
ErrHandler:
        ' Any failure while building or showing the dialog is logged under this method's name.
        WriteToLog(Err.Number, Err.Description, cstrModuleName, "CollectObjects")
    End Sub

    ''' <summary>
    ''' Runs the selected collection with the dialog open, closes it, then writes a status row for
    ''' the run; errors are logged and control resumes at EndSub so the cursor is still reset.
    ''' </summary>
    Public Sub Prepare()
    On Error GoTo ErrHandler
        Dim strStatusCode As String
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.SetReportDescription("Preparing to collect data...")
        Cursor.Current = Cursors.Arrow

        ' Only "DCGROUPS" is handled; any other method value skips enumeration but still closes
        ' the dialog and records a status.
        Select Case mstrCollectionMethod
            Case "DCGROUPS"
                EnumerateObjects(mstrSearchServerName, mstrSearchDomainName, mstrLoginUserName, mstrPassword)
        End Select
        objProcessingDlg.CloseDialog()

        ' A canceled run leaves the complete flag as it was, so the status recorded depends on
        ' whether cancellation happened.
        If mblnCancelEnumeration = False Then
            mblnReportCollectionComplete = True
        End If

        ' set the status for access denied object in database
        strStatusCode = "D"

        ' "D" marks a finished collection and "C" a canceled one, derived from the complete flag
        ' after the run.
        If mblnReportCollectionComplete = False Then
            strStatusCode = "C"
        End If

        ' The database argument is chosen the same way EnumerateObjects chooses it; IIf evaluates
        ' both branches, so CurrentPath runs even for a non-MDB back end.
        SetReportStatusForEnumeration("\\" & mstrSearchServerName, _
                    "", "Enumeration-UserGroupsDC", _
                    IIf(ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB, NTFSAuditorCommon.CurrentPath("Enumeration.ark", True), "NTFSSecurityAuditor-" & My.Computer.Name), _
                    strStatusCode)
EndSub:
        Cursor.Current = Cursors.WaitCursor
        Exit Sub

ErrHandler:
        ' Logged under the name "PrepareReport" rather than this method's name.
        WriteToLog(Err.Number, Err.Description, cstrModuleName, "PrepareReport")
        Resume EndSub
    End Sub
    ''' <summary>
    ''' Settles which credentials the LDAP binds use, then enumerates groups and afterwards users
    ''' into the same database; an exception anywhere is logged and ends the method.
    ''' </summary>
    Public Sub EnumerateObjects(ByVal strServerName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String)
        Dim objConnectionStatus As ConnectionMGRConnectionStatus
        Dim mblnisLoginCanceled As Boolean = False
        Dim blnIsLocal As Boolean
        Dim objConnection As Object

        Dim blnIsConnected As Boolean
        Dim strLocalComputer As Object = Nothing
        Dim objConnectionState As Object
        Dim objConnectionPropagate As Object = Nothing
        Dim objConnectionProperty As Object
        Try
            objConnection = Nothing
            blnIsConnected = False
            objConnectionStatus = ConnectionMGRConnectionStatus.ConMGRConnectionStatusNotConnected
            blnIsLocal = True
            ' Only the interactive path consults the connection manager; non-interactive runs keep
            ' the credentials given to CollectObjects.
            If IsInteractive = "Y" Then
                ' VB's And does not short-circuit, so HasRights always runs here and updates
                ' mblnHasRights; the connection manager is consulted only when the anonymous bind
                ' fails and no credentials were supplied.
                If Not HasRights(strServerName) And _
                        (String.IsNullOrEmpty(strUserName) And String.IsNullOrEmpty(strPassword)) Then
                    'get the connection object
                    objConnectionState = mobjConMGR.GetConnectionStatus(strDomainName)
                    objConnectionProperty = Nothing
                    ' When the manager holds a connection for this domain, its stored user name
                    ' and password replace the empty ones from CollectObjects.
                    If mobjConMGR.GetConnectionObject(strDomainName, objConnectionProperty) Then
                        mstrLoginUserName = objConnectionProperty.GetInfo(ConnectionMGRProperty.ConMGRPropertyUserName)
                        mstrPassword = objConnectionProperty.GetInfo(ConnectionMGRProperty.ConMGRPropertyPassword)
                        objConnectionProperty = Nothing
                    End If
                    ' No connection attempt is made when the manager already reports a canceled
                    ' login for this domain.
                    If Not (objConnectionState = ConnectionMGRProperty.ConMGRPropertyLoginCanceled) Then
                        ' Connects to the "root\cimv2" namespace with the current credentials,
                        ' parented to MainWindowHandle; the login-canceled flag comes back through
                        ' the ByRef argument.
                        blnIsConnected = ConnectToComputer(mobjConMGR, strDomainName, strServerName, "root\cimv2", _
                               mstrLoginUserName, mstrPassword, strLocalComputer, blnIsLocal, MainWindowHandle, _
                               objConnectionStatus, mblnisLoginCanceled, objConnectionPropagate)
                        ' After a canceled login the manager's stored credentials are read again,
                        ' since they may differ from those copied earlier.
                        If mblnisLoginCanceled Then
                            If mobjConMGR.GetConnectionObject(strDomainName, objConnection) Then
                                mstrLoginUserName = objConnection.GetInfo(ConnectionMGRProperty.ConMGRPropertyUserName)
                                mstrPassword = objConnection.GetInfo(ConnectionMGRProperty.ConMGRPropertyPassword)
                                objConnection = Nothing
                                'code to convert it to name
                                Dim objUtilities As New NTFSAuditorCommon.Utilities
                                Dim strloginNewdomain As String = String.Empty
                                Dim strTempmachineSIDString As String = String.Empty
                                Dim objAttributes As String = String.Empty

                                ' The output values of this call are local variables that are not
                                ' read afterwards.
                                objUtilities.GetNetBiosName(strServerName, mstrLoginUserName, mstrPassword, strloginNewdomain, objAttributes, strTempmachineSIDString)
                            End If
                        End If
                    End If
                Else
                    ' Reached when the anonymous bind succeeded or credentials were supplied, so
                    ' the given credentials are used unchanged.
                    blnIsConnected = True
                End If
            Else
                mblnHasRights = HasRights(strServerName)
            End If
            ' Groups are always written before users; with a non-MDB back end both go to the
            ' database named "NTFSSecurityAuditor-" plus this computer's name, e.g.
            ' "NTFSSecurityAuditor-WS01".
            Me.EnumerateGroups(strServerName, IIf(ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB, NTFSAuditorCommon.CurrentPath("Enumeration.ark", True), "NTFSSecurityAuditor-" & My.Computer.Name), strDomainName)
            Me.EnumerateUsers(strServerName, IIf(ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB, NTFSAuditorCommon.CurrentPath("Enumeration.ark", True), "NTFSSecurityAuditor-" & My.Computer.Name), strDomainName)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, cstrModuleName, "EnumerateObjects")
        End Try
    End Sub
    ''' <summary>
    ''' Searches the server for group objects and appends one "Group" row per resolved SID; under On
    ''' Error Resume Next a failing statement is skipped and the loop carries on with the next one.
    ''' </summary>
    Public Function EnumerateGroups(ByVal mstrHostName As String, ByVal strDataBaseName As String, ByVal strDomainName As String) As Boolean
        On Error Resume Next
        Dim objCOMUserPath As Object = Nothing
        Dim objCOMdbConnection As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim strSearchHostName As String = String.Empty
        Dim blnResult As Boolean = False
        Dim blnIsRecordsetOpen As Boolean = False
        Dim objPropertyName As String = String.Empty
        Dim arrstrGroupSidByte() As Byte
        Dim arrstrGroupSID() As Object
        Dim objCOMGroupEntry As DirectoryEntry
        Dim objCOMGroupResults As SearchResult
        Dim objCOMGroupsSearcher As DirectorySearcher
        Dim arrstrPropertiesToLoad(0) As String
        Dim strPropertyValue As Object
        Dim objCurrentGroupSID As SecurityIdentifier
        Dim objCOMMemberPath As Object = Nothing
        Dim mstrsearchgroupName As String = String.Empty
        Dim strCurrentGroupSid As String = String.Empty

        objProcessingDlg.SetTitle("Collecting data ...")
        objProcessingDlg.EnableCancelButton(False)

        strSearchHostName = "\\" & mstrHostName
        ' Both values must be empty for the bind to use the process credentials; if either is set,
        ' both are passed.
        If String.IsNullOrEmpty(mstrLoginUserName) And String.IsNullOrEmpty(mstrPassword) Then
            objCOMGroupEntry = New System.DirectoryServices.DirectoryEntry("LDAP://" & mstrHostName)
        Else
            objCOMGroupEntry = New System.DirectoryServices.DirectoryEntry("LDAP://" & mstrHostName, mstrLoginUserName, mstrPassword)
        End If
        ' Only the SID is requested, which keeps each result small.
        arrstrPropertiesToLoad(0) = "ObjectSID"
        objCOMGroupsSearcher = New System.DirectoryServices.DirectorySearcher(objCOMGroupEntry, _
                                                                              "(objectclass=group)", arrstrPropertiesToLoad)

        'make the searcher return pagewise instead of the whole list at once
        objCOMGroupsSearcher.CacheResults = False
        objCOMGroupsSearcher.PageSize = 1000
        objProcessingDlg.EnableCancelButton(False)

        Dim objCOMGroupResultCollection As SearchResultCollection = objCOMGroupsSearcher.FindAll
        For Each objCOMGroupResults In objCOMGroupResultCollection
            If mblnCancelEnumeration = True Then
                Exit For
            End If
            ' A fresh database connection and recordset are opened and closed for each search
            ' result, so each account costs one full open and close cycle.
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                blnResult = OpenConnection(objCOMdbConnection, strDataBaseName)
            Else
                blnResult = OpenDBConnectionEx(objCOMdbConnection, strDataBaseName)
            End If

            If blnResult Then
                ' open the adodb recordset

                If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                    ' "WHERE 1=2" matches no rows, giving an empty recordset with the table's
                    ' columns that AddNew can append to.
                    strSQL = "SELECT * FROM [tblDCAllAccounts] WHERE 1=2"
                    blnIsRecordsetOpen = OpenRecordSet(objCOMUserPath, strSQL, objCOMdbConnection, modGlobal.CursorTypeEnum.adOpenForwardOnly, _
                                                  modGlobal.LockTypeEnum.adLockOptimistic, modGlobal.CursorLocationEnum.adUseServer)
                Else
                    strSQL = "SELECT * FROM [EnumerationtblDCAllAccounts] WHERE 1=2"
                    blnIsRecordsetOpen = OpenRecordsetEx(objCOMdbConnection, objCOMUserPath, strSQL)
                End If

                If blnIsRecordsetOpen Then

                    ' Result properties also include the path the searcher always adds, so names
                    ' are matched case-insensitively against the SID attribute.
                    For Each objPropertyName In objCOMGroupResults.Properties.PropertyNames
                        If String.Equals(objPropertyName, "ObjectSID", StringComparison.InvariantCultureIgnoreCase) Then
                            strPropertyValue = objCOMGroupResults.Properties("ObjectSID")(0)
                            ' Both arrays are resized for each result; the SecurityIdentifier
                            ' constructor reads only as many bytes from offset 0 as the SID's own
                            ' header calls for.
                            ReDim arrstrGroupSidByte(100)
                            ReDim arrstrGroupSID(100)
                            objCOMGroupResults.Properties("ObjectSID")(0).CopyTo(arrstrGroupSID, 0)
                            arrstrGroupSID.CopyTo(arrstrGroupSidByte, 0)
                            objCurrentGroupSID = New SecurityIdentifier(arrstrGroupSidByte, 0)

                            ' String form starting "S-", which TranslateAccountSidwithouttype
                            ' parses back into binary.
                            strCurrentGroupSid = objCurrentGroupSID.ToString
                            Dim objUtilities As New NTFSAuditorCommon.Utilities
                            Dim strloginNewdomain As String = String.Empty
                            Dim strTempmachineSIDString As String = String.Empty
                            Dim objAttributes As String = String.Empty

                            ' The out values of this call are local to this block and are not read
                            ' afterwards.
                            objUtilities.GetNetBiosName(mstrHostName, mstrLoginUserName, mstrPassword, strloginNewdomain, _
                                                        objAttributes, strTempmachineSIDString)
                            ' Resolution is performed on the searched host, and the name lands in
                            ' mstrsearchgroupName, which is read after the property loop.
                            TranslateAccountSidwithouttype(strCurrentGroupSid, mstrHostName, mstrsearchgroupName)

                        End If
                    Next
                    objProcessingDlg.SetReportDescription("Collecting :" & Space(1) & mstrsearchgroupName)
                    ' AddNew runs before the name check here, while in EnumerateUsers it runs only
                    ' when a name exists.
                    objCOMUserPath.AddNew()
                    ' Rows are written only for a non-empty name; a SID that cannot be resolved
                    ' usually arrives as "Unknown Account" and is still written.
                    If Not String.IsNullOrEmpty(mstrsearchgroupName) Then
                        objCOMUserPath("DomainName") = strDomainName
                        objCOMUserPath("ServerName") = strSearchHostName
                        objCOMUserPath("Account Name") = mstrsearchgroupName
                        objCOMUserPath("Account Type") = "Group"
                        objCOMUserPath.Update()
                    End If

                    objProcessingDlg.SetReportDescription("Collecting data for group:" & Space(1) & mstrsearchgroupName)
                    ' Checking again after the row is written lets a cancel stop the run with the
                    ' current account already stored.
                    If mblnCancelEnumeration = True Then
                        Exit For
                    End If
                End If
                ' Closed for each result, whether or not the recordset opened, before the
                ' connection closes below.
                CloseRecordset(objCOMUserPath, True)

            End If
            CloseConnection(objCOMdbConnection)
        Next

        If Not objCOMdbConnection Is Nothing Then
            objCOMdbConnection = Nothing
        End If
        If Not objCOMUserPath Is Nothing Then
            objCOMUserPath = Nothing
        End If
        ' The result collection, searcher and entry are released in the reverse order of creation.
        objCOMGroupResultCollection.Dispose()
        objCOMGroupsSearcher.Dispose()
        objCOMGroupEntry.Dispose()
        objCOMGroupEntry = Nothing
        objCOMGroupsSearcher = Nothing
        strSQL = Nothing
        strSearchHostName = Nothing
        objPropertyName = Nothing
        objCOMMemberPath = Nothing
        mstrsearchgroupName = Nothing
        strCurrentGroupSid = Nothing
    End Function

    ''' <summary>
    ''' Same flow as EnumerateGroups but for user objects, writing "User" rows; the names from both
    ''' runs go into the same table.
    ''' </summary>
    Public Function EnumerateUsers(ByVal mstrHostName As String, ByVal strDataBaseName As String, ByVal strDomainName As String) As Boolean
        On Error Resume Next
        Dim objCOMUserPath As Object = Nothing
        Dim objCOMdbConnection As Object = Nothing
        Dim strSQL As String = String.Empty
        Dim strSearchHostName As String = String.Empty
        Dim blnResult As Boolean = False
        Dim blnIsRecordsetOpen As Boolean = False
        Dim objPropertyName As String = String.Empty
        Dim arrstrGroupSidByte() As Byte
        Dim arrstrGroupSID() As Object
        Dim objCOMGroupEntry As DirectoryEntry
        Dim objCOMGroupResults As SearchResult
        Dim objCOMGroupsSearcher As DirectorySearcher
        Dim arrstrPropertiesToLoad(0) As String
        Dim strPropertyValue As Object
        Dim objCurrentGroupSID As SecurityIdentifier
        Dim objCOMMemberPath As Object = Nothing
        Dim mstrsearchgroupName As String = String.Empty
        Dim strCurrentGroupSid As String = String.Empty

        objProcessingDlg.SetTitle("Collecting data ...")
        objProcessingDlg.EnableCancelButton(False)

        strSearchHostName = "\\" & mstrHostName
        If String.IsNullOrEmpty(mstrLoginUserName) And String.IsNullOrEmpty(mstrPassword) Then
            objCOMGroupEntry = New System.DirectoryServices.DirectoryEntry("LDAP://" & mstrHostName)
        Else
            objCOMGroupEntry = New System.DirectoryServices.DirectoryEntry("LDAP://" & mstrHostName, mstrLoginUserName, mstrPassword)
        End If
        ' Requested in lower case; the case-insensitive match below still finds it.
        arrstrPropertiesToLoad(0) = "objectSid"
        ' In Active Directory computer objects also carry the user object class, so this filter
        ' returns them as well.
        objCOMGroupsSearcher = New System.DirectoryServices.DirectorySearcher(objCOMGroupEntry, _
                                                                              "(objectclass=user)", arrstrPropertiesToLoad)

        'make the searcher return pagewise instead of the whole list at once
        objCOMGroupsSearcher.CacheResults = False
        objCOMGroupsSearcher.PageSize = 1000
        objProcessingDlg.EnableCancelButton(False)

        Dim objCOMGroupResultCollection As SearchResultCollection = objCOMGroupsSearcher.FindAll
        For Each objCOMGroupResults In objCOMGroupResultCollection
            If mblnCancelEnumeration = True Then
                Exit For
            End If
            If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                blnResult = OpenConnection(objCOMdbConnection, strDataBaseName)
            Else
                blnResult = OpenDBConnectionEx(objCOMdbConnection, strDataBaseName)
            End If

            If blnResult Then
                ' open the adodb recordset

                If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
                    strSQL = "SELECT * FROM [tblDCAllAccounts] WHERE 1=2"
                    blnIsRecordsetOpen = OpenRecordSet(objCOMUserPath, strSQL, objCOMdbConnection, modGlobal.CursorTypeEnum.adOpenForwardOnly, _
                                                  modGlobal.LockTypeEnum.adLockOptimistic, modGlobal.CursorLocationEnum.adUseServer)
                Else
                    strSQL = "SELECT * FROM [EnumerationtblDCAllAccounts] WHERE 1=2"
                    blnIsRecordsetOpen = OpenRecordsetEx(objCOMdbConnection, objCOMUserPath, strSQL)
                End If

                If blnIsRecordsetOpen Then

                    For Each objPropertyName In objCOMGroupResults.Properties.PropertyNames
                        If String.Equals(objPropertyName, "ObjectSID", StringComparison.InvariantCultureIgnoreCase) Then
                            strPropertyValue = objCOMGroupResults.Properties("ObjectSID")(0)
                            ReDim arrstrGroupSidByte(100)
                            ReDim arrstrGroupSID(100)
                            objCOMGroupResults.Properties("ObjectSID")(0).CopyTo(arrstrGroupSID, 0)
                            arrstrGroupSID.CopyTo(arrstrGroupSidByte, 0)
                            objCurrentGroupSID = New SecurityIdentifier(arrstrGroupSidByte, 0)

                            strCurrentGroupSid = objCurrentGroupSID.ToString
                            Dim objUtilities As New NTFSAuditorCommon.Utilities
                            Dim strloginNewdomain As String = String.Empty
                            Dim strTempmachineSIDString As String = String.Empty
                            Dim objAttributes As String = String.Empty

                            objUtilities.GetNetBiosName(mstrHostName, mstrLoginUserName, mstrPassword, strloginNewdomain, _
                                                        objAttributes, strTempmachineSIDString)
                            TranslateAccountSidwithouttype(strCurrentGroupSid, mstrHostName, mstrsearchgroupName)
                        End If
                    Next

                    objProcessingDlg.SetReportDescription("Collecting :" & Space(1) & mstrsearchgroupName)
                    ' AddNew sits inside the check here, so an empty name adds no pending row.
                    If Not String.IsNullOrEmpty(mstrsearchgroupName) Then
                        objCOMUserPath.AddNew()
                        objCOMUserPath("DomainName") = strDomainName
                        objCOMUserPath("ServerName") = strSearchHostName
                        objCOMUserPath("Account Name") = mstrsearchgroupName
                        objCOMUserPath("Account Type") = "User"
                        objCOMUserPath.Update()
                    End If

                    ' The progress text shows the last resolved name until the next result updates
                    ' it.
                    objProcessingDlg.SetReportDescription("Collecting data for user:" & Space(1) & mstrsearchgroupName)
                    If mblnCancelEnumeration = True Then
                        Exit For
                    End If
                End If
                CloseRecordset(objCOMUserPath, True)

            End If
            CloseConnection(objCOMdbConnection)
        Next

        If Not objCOMdbConnection Is Nothing Then
            objCOMdbConnection = Nothing
        End If
        If Not objCOMUserPath Is Nothing Then
            objCOMUserPath = Nothing
        End If
        objCOMGroupResultCollection.Dispose()
        objCOMGroupsSearcher.Dispose()
        objCOMGroupEntry.Dispose()
        objCOMGroupEntry = Nothing
        objCOMGroupsSearcher = Nothing
        strSQL = Nothing
        strSearchHostName = Nothing
        objPropertyName = Nothing
        objCOMMemberPath = Nothing
        mstrsearchgroupName = Nothing
        strCurrentGroupSid = Nothing
    End Function
    ''' <summary>
    ''' Returns True when an LDAP bind to the server with the current process credentials succeeds,
    ''' and stores the same answer in mblnHasRights.
    ''' </summary>
    Public Function HasRights(ByVal strServerName As String) As Boolean
        Dim objCOMGroupEntry As DirectoryEntry
        Dim blnReturnValue As Boolean = False
        Dim objCOMGroupResults As String = String.Empty
        Try
            Try
                objCOMGroupEntry = New System.DirectoryServices.DirectoryEntry("LDAP://" & strServerName)
                ' DirectoryEntry binds lazily, so reading Guid forces the bind; any failure, such
                ' as denied access or an unreachable server, throws and is caught below.
                objCOMGroupResults = objCOMGroupEntry.Guid.ToString
                blnReturnValue = True
                mblnHasRights = True
            Catch ex As Exception
                blnReturnValue = False
                mblnHasRights = False
            End Try
        Finally
            ' Disposes the entry whether the bind succeeded or threw.
            If objCOMGroupEntry IsNot Nothing Then objCOMGroupEntry.Dispose()
            objCOMGroupEntry = Nothing
        End Try

        Return blnReturnValue
    End Function
    ''' <summary>
    ''' Raised by the processing dialog; the flag makes both enumeration loops exit at their next
    ''' check, and Prepare then records the run as canceled.
    ''' </summary>
    Private Sub objProcessingDlg_ReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
        mblnCancelEnumeration = True

    End Sub
End Class
