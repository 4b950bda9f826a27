' Stand-ins for the Windows DLL functions the parts Declare (netapi32, advapi32, mpr, credui, kernel32,
' shell32, ole32, user32), which cannot load under Mono. Same names and
' argument order as the Declares, one module per DLL: the network's work is answered from the
' network stand-in (NetworkHost, the XML file), the rest with .NET. Buffers the callers read with
' Marshal.PtrToStructure are laid out as the native structures (Unicode strings, natural alignment)
' and released by NetApiBufferFree. A string a Declare fills in place is a ByRef String here.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Text
Imports WindowsNetwork

''' <summary>Native-layout buffers for the netapi32 stand-ins: records of strings (LPWSTR), integers and GUIDs.</summary>
Friend Module NativeBuffers

    Private ReadOnly _owned As New Dictionary(Of IntPtr, List(Of IntPtr))

    Private Function FieldSize(ByVal v As Object) As Integer
        If TypeOf v Is Guid Then Return 16
        If TypeOf v Is Integer Then Return 4
        Return IntPtr.Size
    End Function

    Private Function FieldAlign(ByVal v As Object) As Integer
        If TypeOf v Is Guid OrElse TypeOf v Is Integer Then Return 4
        Return IntPtr.Size
    End Function

    ''' <summary>One block holding the records one after another; each String field points to its own Unicode copy.</summary>
    Friend Function Build(ByVal records As List(Of Object())) As IntPtr
        If records.Count = 0 Then Return IntPtr.Zero
        Dim offsets As New List(Of Integer), size As Integer = 0, align As Integer = 4
        For Each v As Object In records(0)
            Dim a As Integer = FieldAlign(v)
            align = Math.Max(align, a)
            size = ((size + a - 1) \ a) * a
            offsets.Add(size)
            size += FieldSize(v)
        Next
        size = ((size + align - 1) \ align) * align
        Dim block As IntPtr = Marshal.AllocHGlobal(size * records.Count)
        Dim strings As New List(Of IntPtr)
        For r As Integer = 0 To records.Count - 1
            Dim baseAddr As IntPtr = IntPtr.Add(block, r * size)
            For f As Integer = 0 To records(r).Length - 1
                Dim v As Object = records(r)(f)
                If TypeOf v Is Integer Then
                    Marshal.WriteInt32(baseAddr, offsets(f), CInt(v))
                ElseIf TypeOf v Is Guid Then
                    Marshal.Copy(CType(v, Guid).ToByteArray(), 0, IntPtr.Add(baseAddr, offsets(f)), 16)
                Else
                    Dim p As IntPtr = If(v Is Nothing, IntPtr.Zero, Marshal.StringToHGlobalUni(CStr(v)))
                    If p <> IntPtr.Zero Then strings.Add(p)
                    Marshal.WriteIntPtr(baseAddr, offsets(f), p)
                End If
            Next
        Next
        SyncLock _owned
            _owned(block) = strings
        End SyncLock
        Return block
    End Function

    Friend Function Free(ByVal block As IntPtr) As Integer
        Dim strings As List(Of IntPtr) = Nothing
        SyncLock _owned
            If Not _owned.TryGetValue(block, strings) Then Return 87
            _owned.Remove(block)
        End SyncLock
        For Each p As IntPtr In strings
            Marshal.FreeHGlobal(p)
        Next
        Marshal.FreeHGlobal(block)
        Return 0
    End Function

    ''' <summary>A computer the network holds, or Nothing; an empty name is this machine.</summary>
    Friend Function Server(ByVal name As String) As XElement
        If String.IsNullOrEmpty(name) Then name = Environment.MachineName
        Return NetworkHost.FindComputer(name)
    End Function

End Module

Namespace WindowsNetwork

''' <summary>netapi32.dll</summary>
Public Module Netapi32

    Public Const NERR_Success As Integer = 0
    Private Const ERROR_BAD_NETPATH As Integer = 53
    Private Const NERR_UserNotFound As Integer = 2221
    Private Const ERROR_NO_SUCH_DOMAIN As Integer = 1355
    Private Const ERROR_NO_SUCH_ALIAS As Integer = 1376

    Public Function NetApiBufferFree(ByVal Buffer As IntPtr) As Integer
        Return NativeBuffers.Free(Buffer)
    End Function

    ''' <summary>Level 1: SHARE_INFO_1 (netname, type, remark) of a computer's shares.</summary>
    Public Function NetShareEnum(ByVal ServerName As String, ByVal Level As Integer, ByRef BufPtr As IntPtr, ByVal PrefMaxLen As Integer, ByRef EntriesRead As Integer, ByRef TotalEntries As Integer, ByRef ResumeHandle As Integer) As Integer
        Dim c As XElement = Server(ServerName)
        If c Is Nothing Then Return ERROR_BAD_NETPATH
        Dim records As New List(Of Object())
        For Each s As XElement In c.Elements("Share")
            If Level = 0 Then
                records.Add(New Object() {NetworkHost.Attr(s, "name")})
            Else
                records.Add(New Object() {NetworkHost.Attr(s, "name"), NetworkHost.ShareTypeCode(s), NetworkHost.Attr(s, "remark")})
            End If
        Next
        BufPtr = NativeBuffers.Build(records)
        EntriesRead = records.Count : TotalEntries = records.Count : ResumeHandle = 0
        Return NERR_Success
    End Function

    ''' <summary>Type bits of a computer as NetServerEnum reports them.</summary>
    Private Function ServerTypeBits(ByVal c As XElement) As Integer
        Dim bits As Integer = &H1 Or &H1000
        If NetworkHost.Attr(c, "os").IndexOf("Server", StringComparison.OrdinalIgnoreCase) >= 0 Then bits = bits Or &H2 Or &H8000
        If NetworkHost.ServerType(c) = "DC" Then
            bits = bits Or If(String.Equals(NetworkHost.Attr(NetworkHost.DomainOf(c), "controller"), NetworkHost.Attr(c, "name"), StringComparison.OrdinalIgnoreCase), &H8, &H10)
        End If
        Return bits
    End Function

    ''' <summary>
    ''' Domains (ServerType &amp;H80000000, SV_TYPE_DOMAIN_ENUM) or the computers of a domain (domain
    ''' pointer: a string made by Marshal.StringToHGlobalAuto; zero = all) whose type bits meet
    ''' ServerType, as SERVER_INFO_100 or SERVER_INFO_101.
    ''' </summary>
    Public Function NetServerEnum(ByVal ServerName As IntPtr, ByVal Level As Integer, ByRef BufPtr As IntPtr, ByVal PrefMaxLen As Integer, ByRef EntriesRead As Integer, ByRef TotalEntries As Integer, ByVal ServerType As Integer, ByVal Domain As IntPtr, ByVal ResumeHandle As IntPtr) As Integer
        Dim records As New List(Of Object())
        If ServerType = &H80000000 Then
            For Each d As XElement In NetworkHost.Domains()
                records.Add(If(Level = 101, New Object() {500, NetworkHost.Attr(d, "name"), 5, 0, &H80001000, NetworkHost.Attr(d, "dns")}, New Object() {500, NetworkHost.Attr(d, "name")}))
            Next
        Else
            Dim domainName As String = If(Domain = IntPtr.Zero, Nothing, Marshal.PtrToStringAuto(Domain))
            If Not String.IsNullOrEmpty(domainName) AndAlso NetworkHost.FindDomain(domainName) Is Nothing Then Return 6118
            For Each c As XElement In NetworkHost.Computers(domainName)
                Dim bits As Integer = ServerTypeBits(c)
                If ServerType <> -1 AndAlso (bits And ServerType) = 0 Then Continue For
                records.Add(If(Level = 101, New Object() {500, NetworkHost.Attr(c, "name"), 6, 1, bits, NetworkHost.Attr(c, "os")}, New Object() {500, NetworkHost.Attr(c, "name")}))
            Next
        End If
        BufPtr = NativeBuffers.Build(records)
        EntriesRead = records.Count : TotalEntries = records.Count
        Return NERR_Success
    End Function

    ''' <summary>Level 100: WKSTA_INFO_100 (platform, computer name, domain, version) of a computer; this machine's domain is the one of the network computer of its name, else WORKGROUP.</summary>
    Public Function NetWkstaGetInfo(ByVal ServerName As String, ByVal Level As Integer, ByRef BufPtr As IntPtr) As Integer
        Dim c As XElement = Server(ServerName)
        Dim name As String, group As String
        If c IsNot Nothing Then
            name = NetworkHost.Attr(c, "name").ToUpperInvariant()
            group = NetworkHost.Attr(NetworkHost.DomainOf(c), "name").ToUpperInvariant()
        ElseIf String.IsNullOrEmpty(ServerName) OrElse String.Equals(NetworkHost.BareName(ServerName), Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
            name = Environment.MachineName.ToUpperInvariant() : group = "WORKGROUP"
        Else
            Return ERROR_BAD_NETPATH
        End If
        BufPtr = NativeBuffers.Build(New List(Of Object()) From {New Object() {500, name, group, 6, 1}})
        Return NERR_Success
    End Function

    ''' <summary>Level 3: LOCALGROUP_MEMBERS_INFO_3 ("DOMAIN\name") of the direct members of a local group of the server (of its domain on a DC).</summary>
    Public Function NetLocalGroupGetMembers(ByVal ServerName As String, ByVal LocalGroupName As String, ByVal Level As Integer, ByRef BufPtr As IntPtr, ByVal PrefMaxLen As Integer, ByRef EntriesRead As Integer, ByRef TotalEntries As Integer, ByVal ResumeHandle As IntPtr) As Integer
        Dim c As XElement = Server(ServerName)
        If c Is Nothing Then Return ERROR_BAD_NETPATH
        Dim context As String = If(NetworkHost.ServerType(c) = "DC", NetworkHost.Attr(NetworkHost.DomainOf(c), "name"), NetworkHost.Attr(c, "name"))
        Dim g As XElement = NetworkHost.Accounts(context).FirstOrDefault(Function(a) NetworkHost.IsGroup(a) AndAlso String.Equals(NetworkHost.Attr(a, "name"), LocalGroupName, StringComparison.OrdinalIgnoreCase))
        If g Is Nothing OrElse NTFSSecurityAuditorSupport.ARKInfo.AccountType(g, g.Parent.Name.LocalName = "Domain") <> "Local Group" Then Return ERROR_NO_SUCH_ALIAS
        Dim records As List(Of Object()) = NetworkHost.Members(g).Select(Function(m) New Object() {NetworkHost.FullAccountName(m)}).ToList()
        BufPtr = NativeBuffers.Build(records)
        EntriesRead = records.Count : TotalEntries = records.Count
        Return NERR_Success
    End Function

    ''' <summary>Level 0: LOCALGROUP_USERS_INFO_0 (name) of the server's groups holding a user (flag 1: also through its groups).</summary>
    Public Function NetUserGetLocalGroups(ByVal ServerName As String, ByVal UserName As String, ByVal Level As Integer, ByVal Flags As Integer, ByRef BufPtr As IntPtr, ByVal PrefMaxLen As Integer, ByRef EntriesRead As Integer, ByRef TotalEntries As Integer) As Integer
        Dim c As XElement = Server(ServerName)
        If c Is Nothing Then Return ERROR_BAD_NETPATH
        Dim context As String = If(NetworkHost.ServerType(c) = "DC", NetworkHost.Attr(NetworkHost.DomainOf(c), "name"), NetworkHost.Attr(c, "name"))
        Dim user As XElement = NetworkHost.FindAccount(UserName, context)
        If user Is Nothing Then Return NERR_UserNotFound
        Dim holders As New List(Of XElement) From {user}
        If (Flags And 1) <> 0 Then holders.AddRange(NetworkHost.GroupsOf(user))
        Dim records As New List(Of Object())
        For Each g As XElement In NetworkHost.Accounts(context).Where(Function(a) NetworkHost.IsGroup(a))
            If NetworkHost.Members(g).Intersect(holders).Any() Then records.Add(New Object() {NetworkHost.Attr(g, "name")})
        Next
        BufPtr = NativeBuffers.Build(records)
        EntriesRead = records.Count : TotalEntries = records.Count
        Return NERR_Success
    End Function

    ''' <summary>DOMAIN_CONTROLLER_INFO of a domain (or of the computer's domain): "\\DC", its address, the domain and DNS forest names.</summary>
    Public Function DsGetDcName(ByVal ComputerName As String, ByVal DomainName As String, ByVal DomainGuid As Integer, ByVal SiteName As String, ByVal Flags As Integer, ByRef DomainControllerInfo As IntPtr) As Integer
        Dim d As XElement = If(String.IsNullOrEmpty(DomainName), NetworkHost.DomainOf(Server(ComputerName)), NetworkHost.FindDomain(DomainName))
        If d Is Nothing Then Return ERROR_NO_SUCH_DOMAIN
        Dim dcName As String = NetworkHost.Attr(d, "controller")
        Dim dc As XElement = NetworkHost.FindComputer(dcName)
        If dc Is Nothing Then Return ERROR_NO_SUCH_DOMAIN
        Dim address As String = If(NetworkHost.Attr(dc, "ip") = "", "\\" & dcName, "\\" & NetworkHost.Attr(dc, "ip"))
        Dim returnDns As Boolean = (Flags And &H40000000) <> 0
        DomainControllerInfo = NativeBuffers.Build(New List(Of Object()) From {New Object() {"\\" & If(returnDns, dcName & "." & NetworkHost.Attr(d, "dns"), dcName), address, 1, Guid.Empty, If(returnDns, NetworkHost.Attr(d, "dns"), NetworkHost.Attr(d, "name")), NetworkHost.Attr(d, "dns"), &H20000000, "Default-First-Site-Name", "Default-First-Site-Name"}})
        Return NERR_Success
    End Function

End Module

''' <summary>advapi32.dll</summary>
Public Module Advapi32

    ''' <summary>SID_NAME_USE of an account: 1 user, 2 group (domain), 4 alias (local group), 5 well-known.</summary>
    Private Function NameUse(ByVal sid As String, ByVal isGroupAccount As Boolean) As Integer
        Dim a As XElement = NetworkHost.FindAccountBySid(sid)
        If sid.StartsWith("S-1-5-32-") Then Return 4
        If a Is Nothing Then Return If(NetworkHost.FindComputerBySid(sid) Is Nothing, 5, 1)
        If Not isGroupAccount Then Return 1
        Return If(NTFSSecurityAuditorSupport.ARKInfo.AccountType(a, True) = "Local Group", 4, 2)
    End Function

    ''' <summary>
    ''' Name and domain of a binary SID. With buffers too small (the first call), False and the
    ''' lengths needed (with the terminating null); else the padded buffers filled, the lengths
    ''' without it and the SID_NAME_USE.
    ''' </summary>
    Public Function LookupAccountSid(ByVal systemName As String, ByVal psid As Byte(), ByRef accountName As String, ByRef cbAccount As Integer, ByRef domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean
        Dim sid As String = New SecurityIdentifier(psid, 0).Value
        Dim name As String = "", authority As String = "", isGroupAccount As Boolean
        If Not NetworkHost.LookupSid(sid, name, authority, isGroupAccount) Then
            cbAccount = 0 : cbDomainName = 0
            Return False
        End If
        If cbAccount <= name.Length OrElse cbDomainName <= authority.Length Then
            cbAccount = name.Length + 1 : cbDomainName = authority.Length + 1
            Return False
        End If
        accountName = name.PadRight(cbAccount, " "c) : cbAccount = name.Length
        domainName = authority.PadRight(cbDomainName, " "c) : cbDomainName = authority.Length
        use = NameUse(sid, isGroupAccount)
        Return True
    End Function

    ''' <summary>
    ''' The binary SID of "DOMAIN\name" or a name into Sid (cbSid bytes). With no buffer or too small
    ''' (the first call), False and the sizes needed.
    ''' </summary>
    Public Function LookupAccountName(ByVal systemName As String, ByVal accountName As String, ByVal Sid As IntPtr, ByRef cbSid As Integer, ByVal referencedDomainName As String, ByRef cchReferencedDomainName As Integer, ByRef peUse As Integer) As Boolean
        Dim context As String = Nothing
        Dim c As XElement = NativeBuffers.Server(systemName)
        If c IsNot Nothing Then context = NetworkHost.Attr(c, "name")
        Dim sidText As String = NetworkHost.LookupName(accountName, context)
        If sidText = "" Then Return False
        Dim si As New SecurityIdentifier(sidText)
        Dim name As String = "", authority As String = "", isGroupAccount As Boolean
        NetworkHost.LookupSid(sidText, name, authority, isGroupAccount)
        If Sid = IntPtr.Zero OrElse cbSid < si.BinaryLength Then
            cbSid = si.BinaryLength : cchReferencedDomainName = authority.Length + 1
            Return False
        End If
        Dim bytes(si.BinaryLength - 1) As Byte
        si.GetBinaryForm(bytes, 0)
        Marshal.Copy(bytes, 0, Sid, bytes.Length)
        cbSid = bytes.Length : cchReferencedDomainName = authority.Length
        peUse = NameUse(sidText, isGroupAccount)
        Return True
    End Function

    ''' <summary>"S-1-..." of the binary SID at pSID, as a string the caller reads with PtrToStringAuto and frees with FreeHGlobal.</summary>
    Public Function ConvertSidToStringSid(ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean
        If pSID = IntPtr.Zero Then Return False
        Dim length As Integer = 8 + 4 * Marshal.ReadByte(pSID, 1)
        Dim bytes(length - 1) As Byte
        Marshal.Copy(pSID, bytes, 0, length)
        ptrSid = Marshal.StringToHGlobalAuto(New SecurityIdentifier(bytes, 0).Value)
        Return True
    End Function

End Module

''' <summary>mpr.dll: connections to network resources of the network stand-in.</summary>
Public Module Mpr

    ''' <summary>
    ''' 0 when the resource's computer (and share, if named) is in the network and the user, if
    ''' given, is an account of it whose password (when the file gives one) matches; else 53 (path
    ''' not found), 67 (share not found) or 1326 (logon failure).
    ''' </summary>
    Private Function Connect(ByVal resource As Object, ByVal password As String, ByVal userName As String) As Integer
        Dim remote As String = CStr(resource.lpRemoteName)
        Dim host As String = "", share As String = "", rest As String = ""
        If Not NetworkHost.SplitUnc(remote, host, share, rest) OrElse NetworkHost.FindComputer(host) Is Nothing Then Return 53
        If share <> "" AndAlso Not share.EndsWith("$") AndAlso NetworkHost.FindShare(host, share) Is Nothing Then Return 67
        If Not String.IsNullOrEmpty(userName) Then
            Dim a As XElement = NetworkHost.FindAccount(userName, NetworkHost.DomainNameOf(host))
            If a Is Nothing Then Return 1326
            If a.Attribute("password") IsNot Nothing AndAlso NetworkHost.Attr(a, "password") <> password Then Return 1326
        End If
        Return 0
    End Function

    Public Function WNetAddConnection2(ByRef lpNetResource As Object, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer
        Return Connect(lpNetResource, lpPassword, lpUserName)
    End Function

    Public Function WNetAddConnection3(ByVal hWndOwner As Object, ByRef lpNetResource As Object, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer
        Return Connect(lpNetResource, lpPassword, lpUserName)
    End Function

    ''' <summary>0 for a connection to a computer of the network; 2250 (not connected) otherwise.</summary>
    Public Function WNetCancelConnection2(ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer
        Dim host As String = "", share As String = "", rest As String = ""
        If NetworkHost.SplitUnc(lpName, host, share, rest) AndAlso NetworkHost.FindComputer(host) IsNot Nothing Then Return 0
        Return 2250
    End Function

End Module

''' <summary>credui.dll: the Windows credentials prompt as a small dialog.</summary>
Public Module Credui

    Private Const NO_ERROR As Integer = 0
    Private Const ERROR_CANCELLED As Integer = 1223
    Private Const ERROR_INVALID_ACCOUNT_NAME As Integer = 1315

    ''' <summary>Asks for user name and password (caption and message from pUiInfo when it has them); 0 on OK, 1223 on Cancel.</summary>
    Public Function CredUIPromptForCredentials(ByRef pUiInfo As Object, ByVal pszTargetName As String, ByVal pReserved As IntPtr, ByVal dwAuthError As Integer, ByVal pszUserName As StringBuilder, ByVal ulUserNameMaxChar As Integer, ByVal pszPassword As StringBuilder, ByVal ulPasswordMaxChar As Integer, ByRef pfSave As Integer, ByVal dwFlags As Integer) As Integer
        Dim caption As String = "Connect to " & pszTargetName, message As String = ""
        Try
            If Not String.IsNullOrEmpty(CStr(pUiInfo.pszCaptionText)) Then caption = CStr(pUiInfo.pszCaptionText)
            message = CStr(pUiInfo.pszMessageText)
        Catch ex As Exception
        End Try
        Using f As New Form(), userBox As New TextBox(), passBox As New TextBox(), ok As New Button(), cancel As New Button(), lbl As New Label()
            f.Text = caption : f.FormBorderStyle = FormBorderStyle.FixedDialog : f.ClientSize = New Size(320, 130) : f.StartPosition = FormStartPosition.CenterScreen
            f.MaximizeBox = False : f.MinimizeBox = False
            lbl.Text = If(String.IsNullOrEmpty(message), "Enter the user name and password for " & pszTargetName, message) : lbl.SetBounds(10, 8, 300, 30)
            userBox.SetBounds(10, 42, 300, 20) : userBox.Text = pszUserName.ToString()
            passBox.SetBounds(10, 68, 300, 20) : passBox.UseSystemPasswordChar = True
            ok.Text = "OK" : ok.DialogResult = DialogResult.OK : ok.SetBounds(150, 98, 75, 24)
            cancel.Text = "Cancel" : cancel.DialogResult = DialogResult.Cancel : cancel.SetBounds(235, 98, 75, 24)
            f.Controls.AddRange(New Control() {lbl, userBox, passBox, ok, cancel})
            f.AcceptButton = ok : f.CancelButton = cancel
            If f.ShowDialog() <> DialogResult.OK Then Return ERROR_CANCELLED
            pszUserName.Length = 0 : pszUserName.Append(Left(userBox.Text, ulUserNameMaxChar))
            pszPassword.Length = 0 : pszPassword.Append(Left(passBox.Text, ulPasswordMaxChar))
        End Using
        Return NO_ERROR
    End Function

    ''' <summary>"DOMAIN\user" or "user@domain" into user and domain.</summary>
    Public Function CredUIParseUserName(ByVal pszUserName As String, ByVal pszUser As StringBuilder, ByVal ulUserMaxChars As Integer, ByVal pszDomain As StringBuilder, ByVal ulDomainMaxChars As Integer) As Integer
        If String.IsNullOrEmpty(pszUserName) Then Return ERROR_INVALID_ACCOUNT_NAME
        Dim user As String = pszUserName, domain As String = ""
        If pszUserName.Contains("\") Then
            domain = pszUserName.Substring(0, pszUserName.IndexOf("\"c)) : user = pszUserName.Substring(pszUserName.IndexOf("\"c) + 1)
        ElseIf pszUserName.Contains("@") Then
            user = pszUserName.Substring(0, pszUserName.IndexOf("@"c)) : domain = pszUserName.Substring(pszUserName.IndexOf("@"c) + 1)
        End If
        pszUser.Length = 0 : pszUser.Append(user)
        pszDomain.Length = 0 : pszDomain.Append(domain)
        Return NO_ERROR
    End Function

    ''' <summary>Credentials are not stored, so there is nothing to confirm.</summary>
    Public Function CredUIConfirmCredentials(ByVal pszTargetName As String, ByVal bConfirm As Boolean) As Integer
        Return NO_ERROR
    End Function

End Module

''' <summary>kernel32.dll</summary>
Public Module Kernel32

    ''' <summary>An environment variable's value into lpBuffer; its length (0 when unset).</summary>
    Public Function GetEnvironmentVariable(ByVal lpName As String, ByRef lpBuffer As String, ByVal nSize As Integer) As Integer
        Dim v As String = Environment.GetEnvironmentVariable(lpName)
        If v Is Nothing Then Return 0
        If v.Length >= nSize Then Return v.Length + 1
        lpBuffer = v.PadRight(nSize, Chr(0))
        Return v.Length
    End Function

    ''' <summary>The Windows folder (SystemRoot/windir, else the system folder .NET gives) into lpBuffer; its length.</summary>
    Public Function GetSystemWindowsDirectory(ByRef lpBuffer As String, ByVal nSize As Integer) As Integer
        Dim v As String = If(Environment.GetEnvironmentVariable("SystemRoot"), Environment.GetEnvironmentVariable("windir"))
        If String.IsNullOrEmpty(v) Then v = Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.System).TrimEnd(Path.DirectorySeparatorChar))
        If String.IsNullOrEmpty(v) Then v = Path.GetPathRoot(Environment.CurrentDirectory)
        If v.Length >= nSize Then Return v.Length + 1
        lpBuffer = v.PadRight(nSize, Chr(0))
        Return v.Length
    End Function

End Module

''' <summary>shell32.dll and ole32.dll's CoTaskMemFree: folders through .NET.</summary>
Public Module Shell32

    Private ReadOnly _picked As New Dictionary(Of Integer, String)
    Private _nextId As Integer = 1

    ''' <summary>The folder of a CSIDL (common application data, application data, documents, ...) into lpszPath.</summary>
    Public Function SHGetFolderPath(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal lpszPath As StringBuilder) As Integer
        Dim f As Environment.SpecialFolder
        Select Case nFolder And &HFF
            Case &H2E : f = Environment.SpecialFolder.CommonApplicationData
            Case &H1A : f = Environment.SpecialFolder.ApplicationData
            Case &H1C : f = Environment.SpecialFolder.LocalApplicationData
            Case &H5 : f = Environment.SpecialFolder.Personal
            Case &H2E + 1 : f = Environment.SpecialFolder.CommonDocuments
            Case &H26 : f = Environment.SpecialFolder.ProgramFiles
            Case &H0 : f = Environment.SpecialFolder.Desktop
            Case Else : Return &H80070057
        End Select
        lpszPath.Length = 0
        lpszPath.Append(Environment.GetFolderPath(f))
        Return 0
    End Function

    ''' <summary>A folder picked in a FolderBrowserDialog; a nonzero token for SHGetPathFromIDList, 0 on Cancel.</summary>
    Public Function SHBrowseForFolder(ByRef lpbi As Object) As Integer
        Using d As New FolderBrowserDialog()
            If d.ShowDialog() <> DialogResult.OK Then Return 0
            SyncLock _picked
                Dim id As Integer = _nextId
                _nextId += 1
                _picked(id) = d.SelectedPath
                Return id
            End SyncLock
        End Using
    End Function

    ''' <summary>The path of a token from SHBrowseForFolder into lpBuffer (null-padded); 1, or 0 for an unknown token.</summary>
    Public Function SHGetPathFromIDList(ByVal pidList As Integer, ByRef lpBuffer As String) As Integer
        Dim p As String = Nothing
        SyncLock _picked
            If Not _picked.TryGetValue(pidList, p) Then Return 0
        End SyncLock
        lpBuffer = p & New String(Chr(0), Math.Max(1, If(lpBuffer, "").Length - p.Length))
        Return 1
    End Function

    ''' <summary>
    ''' Message 5 (ABM_GETTASKBARPOS): pData.rc gets the desktop panel's bounds, the strip of the primary
    ''' screen below its working area (empty when the screen has none); 1. Other messages: 0.
    ''' </summary>
    Public Function SHAppBarMessage(ByVal dwMessage As Integer, ByRef pData As Object) As Integer
        If dwMessage <> 5 Then Return 0
        Dim bounds As Rectangle = Screen.PrimaryScreen.Bounds, work As Rectangle = Screen.PrimaryScreen.WorkingArea
        Dim t As Type = pData.GetType()
        Dim p As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(t))
        Try
            Marshal.StructureToPtr(pData, p, False)
            Dim rcOffset As Integer = Marshal.OffsetOf(t, "rc").ToInt32()
            Dim values() As Integer = {bounds.Left, Math.Min(work.Bottom, bounds.Bottom), bounds.Right, bounds.Bottom}
            For i As Integer = 0 To 3
                Marshal.WriteInt32(p, rcOffset + 4 * i, values(i))
            Next
            pData = Marshal.PtrToStructure(p, t)
        Finally
            Marshal.FreeHGlobal(p)
        End Try
        Return 1
    End Function

    ''' <summary>ole32's CoTaskMemFree for a token of SHBrowseForFolder.</summary>
    Public Sub CoTaskMemFree(ByVal hMem As Integer)
        SyncLock _picked
            _picked.Remove(hMem)
        End SyncLock
    End Sub

End Module

''' <summary>user32.dll: window calls through System.Windows.Forms.</summary>
Public Module User32

    ''' <summary>Stops (nonzero handle) or resumes (0) drawing of a window: its layout is suspended meanwhile.</summary>
    Public Function LockWindowUpdate(ByVal hwndLock As Integer) As Integer
        Static locked As Control
        If locked IsNot Nothing Then
            locked.ResumeLayout()
            locked.Refresh()
            locked = Nothing
        End If
        If hwndLock <> 0 Then
            locked = Control.FromHandle(New IntPtr(hwndLock))
            If locked IsNot Nothing Then locked.SuspendLayout()
        End If
        Return 1
    End Function

    ''' <summary>Nonzero when mouse or keyboard input waits in the queue: Mono gives no such test, so the caller's DoEvents loop runs on.</summary>
    Public Function GetInputState() As Integer
        Return 0
    End Function

    ''' <summary>Hides a text box's caret: Mono draws none for a read-only box, so there is nothing to do.</summary>
    Public Function HideCaret(ByVal hwnd As Integer) As Integer
        Return 1
    End Function

    ''' <summary>Ends mouse capture of whichever control holds it.</summary>
    Public Function ReleaseCapture() As Integer
        For Each f As Form In Application.OpenForms
            ReleaseFrom(f)
        Next
        Return 1
    End Function

    Private Sub ReleaseFrom(ByVal c As Control)
        If c.Capture Then c.Capture = False
        For Each child As Control In c.Controls
            ReleaseFrom(child)
        Next
    End Sub

    ''' <summary>Moves a control into another (e.g. a progress bar into a status bar); the old parent's handle, 0 when either is unknown.</summary>
    Public Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
        Dim child As Control = Control.FromHandle(New IntPtr(hWndChild))
        Dim parent As Control = Control.FromHandle(New IntPtr(hWndNewParent))
        If child Is Nothing OrElse parent Is Nothing Then Return 0
        Dim old As Control = child.Parent
        child.Parent = parent
        Return If(old Is Nothing, 0, old.Handle.ToInt32())
    End Function

End Module

End Namespace
