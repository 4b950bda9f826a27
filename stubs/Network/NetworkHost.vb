' Stand-in for the Windows network: domains, computers, shares, accounts and
' security descriptors are read from ONE XML file, SECURITY_NETWORK_FILE (default: SampleNetwork.xml
' in bin/Network/ beside Stubs.dll). A share names a local folder of this machine (relative to the XML file's folder
' or absolute), so its folders and files are real; their security descriptors are SDDL in the file,
' and a path with none inherits from its parent.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal

Namespace WindowsNetwork

Public Module NetworkHost

    Public Const NetworkFileVariable As String = "SECURITY_NETWORK_FILE"

    Private _doc As XDocument
    Private _docPath As String
    Private _docTime As Date

    ''' <summary>The XML file in use: the environment variable, else Network/SampleNetwork.xml beside Stubs.dll (its CodeBase: test runners shadow-copy).</summary>
    Public ReadOnly Property NetworkFile() As String
        Get
            Dim p As String = Environment.GetEnvironmentVariable(NetworkFileVariable)
            If String.IsNullOrEmpty(p) Then p = Path.Combine(Path.GetDirectoryName(New Uri(GetType(NetworkHost).Assembly.CodeBase).LocalPath), "Network", "SampleNetwork.xml")
            Return Path.GetFullPath(p)
        End Get
    End Property

    Private ReadOnly Property Doc() As XDocument
        Get
            Dim p As String = NetworkFile
            If _doc Is Nothing OrElse _docPath <> p OrElse _docTime <> File.GetLastWriteTimeUtc(p) Then
                _doc = XDocument.Load(p)
                _docPath = p
                _docTime = File.GetLastWriteTimeUtc(p)
            End If
            Return _doc
        End Get
    End Property

    Friend Function Attr(ByVal e As XElement, ByVal name As String) As String
        If e Is Nothing Then Return ""
        Dim a As XAttribute = e.Attribute(name)
        If a Is Nothing Then Return ""
        Return a.Value
    End Function

    ''' <summary>"\\HOST", "HOST.dns.name", "DOMAIN\HOST" or "HOST" -> "HOST".</summary>
    Public Function BareName(ByVal name As String) As String
        If name Is Nothing Then Return ""
        name = name.Trim().TrimStart("\"c, "/"c)
        Dim i As Integer = name.IndexOfAny(New Char() {"\"c, "/"c})
        If i >= 0 Then name = name.Substring(0, i)
        Return name
    End Function

    Private Function Same(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function Domains() As List(Of XElement)
        Return Doc.Root.Elements("Domain").ToList()
    End Function

    ''' <summary>A domain by its NetBIOS or DNS name.</summary>
    Public Function FindDomain(ByVal name As String) As XElement
        name = BareName(name)
        Return Domains().FirstOrDefault(Function(d) Same(Attr(d, "name"), name) OrElse Same(Attr(d, "dns"), name))
    End Function

    Public Function Computers(Optional ByVal domain As String = Nothing) As List(Of XElement)
        If String.IsNullOrEmpty(domain) Then Return Doc.Root.Descendants("Computer").ToList()
        Dim d As XElement = FindDomain(domain)
        If d Is Nothing Then Return New List(Of XElement)
        Return d.Elements("Computer").ToList()
    End Function

    ''' <summary>A computer by "\\HOST", its name, its DNS name (host.domain.dns) or its address.</summary>
    Public Function FindComputer(ByVal name As String) As XElement
        Dim n As String = BareName(name)
        For Each c As XElement In Computers()
            Dim cn As String = Attr(c, "name")
            If Same(cn, n) OrElse Same(cn & "." & Attr(DomainOf(c), "dns"), n) OrElse (Attr(c, "ip") <> "" AndAlso Attr(c, "ip") = n) Then Return c
            If n.Contains(".") AndAlso Same(cn, n.Split("."c)(0)) AndAlso Not Char.IsDigit(n(0)) Then Return c
        Next
        Return Nothing
    End Function

    Public Function DomainOf(ByVal computer As XElement) As XElement
        If computer Is Nothing Then Return Nothing
        Return computer.Parent
    End Function

    Public Function DomainNameOf(ByVal computerName As String) As String
        Return Attr(DomainOf(FindComputer(computerName)), "name")
    End Function

    ''' <summary>"DC" for the domain's controller (or role="DC"), else the computer's role ("Member" by default).</summary>
    Public Function ServerType(ByVal computer As XElement) As String
        Dim role As String = Attr(computer, "role")
        If Same(role, "DC") OrElse Same(Attr(DomainOf(computer), "controller"), Attr(computer, "name")) Then Return "DC"
        If role = "" Then Return "Member"
        Return role
    End Function

    Public Function Shares(ByVal computerName As String) As List(Of XElement)
        Dim c As XElement = FindComputer(computerName)
        If c Is Nothing Then Return New List(Of XElement)
        Return c.Elements("Share").ToList()
    End Function

    Public Function FindShare(ByVal computerName As String, ByVal shareName As String) As XElement
        Return Shares(computerName).FirstOrDefault(Function(s) Same(Attr(s, "name"), shareName))
    End Function

    ''' <summary>The local folder of this machine that holds the share's content.</summary>
    Public Function ShareFolder(ByVal share As XElement) As String
        Dim f As String = Attr(share, "folder").Replace("\"c, Path.DirectorySeparatorChar)
        If f = "" Then Return ""
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(NetworkFile), f))
    End Function

    ''' <summary>Splits "\\HOST\Share\a\b" into host, share and the relative part "a\b".</summary>
    Public Function SplitUnc(ByVal unc As String, ByRef host As String, ByRef share As String, ByRef rest As String) As Boolean
        host = "" : share = "" : rest = ""
        If unc Is Nothing Then Return False
        Dim p As String = unc.Replace("/"c, "\"c)
        If Not p.StartsWith("\\") Then Return False
        Dim parts() As String = p.Substring(2).Split(New Char() {"\"c}, 3)
        host = parts(0)
        If parts.Length > 1 Then share = parts(1)
        If parts.Length > 2 Then rest = parts(2).Trim("\"c)
        Return True
    End Function

    ''' <summary>
    ''' The local path of a network path: "\\HOST\Share\a" gives the share's folder joined with "a";
    ''' "C:\Data\a" on a computer gives the folder of the share whose path holds it. Any other path is
    ''' returned as it is.
    ''' </summary>
    Public Function LocalPath(ByVal networkPath As String, Optional ByVal computerName As String = Nothing) As String
        Dim host As String = "", shareName As String = "", rest As String = ""
        Dim share As XElement = Nothing
        If SplitUnc(networkPath, host, shareName, rest) Then
            share = FindShare(host, shareName)
            If share Is Nothing AndAlso shareName.EndsWith("$") AndAlso shareName.Length = 2 Then
                Return LocalPath(shareName.Substring(0, 1) & ":\" & rest, host)
            End If
        ElseIf networkPath IsNot Nothing AndAlso networkPath.Length >= 2 AndAlso networkPath(1) = ":"c Then
            share = ShareByPath(networkPath, computerName, rest)
        End If
        If share Is Nothing Then Return networkPath
        Dim f As String = ShareFolder(share)
        For Each part As String In rest.Split(New Char() {"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim exact As String = Path.Combine(f, part)
            If Not Directory.Exists(exact) AndAlso Not File.Exists(exact) AndAlso Directory.Exists(f) Then
                Dim found As String = Directory.GetFileSystemEntries(f).FirstOrDefault(Function(e) Same(Path.GetFileName(e), part))
                If found IsNot Nothing Then exact = found
            End If
            f = exact
        Next
        Return f
    End Function

    ''' <summary>The share (of the named computer, or of any) whose Windows path holds the given path.</summary>
    Private Function ShareByPath(ByVal winPath As String, ByVal computerName As String, ByRef rest As String) As XElement
        Dim list As List(Of XElement) = If(String.IsNullOrEmpty(computerName), Doc.Root.Descendants("Share").ToList(), Shares(computerName))
        Dim p As String = winPath.TrimEnd("\"c)
        For Each s As XElement In list.OrderByDescending(Function(x) Attr(x, "path").Length)
            Dim sp As String = Attr(s, "path").TrimEnd("\"c)
            If sp <> "" AndAlso (Same(p, sp) OrElse p.StartsWith(sp & "\", StringComparison.OrdinalIgnoreCase)) Then
                rest = p.Substring(sp.Length).Trim("\"c)
                Return s
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>The Windows path a share gives (path attribute, else "C:\" & share name).</summary>
    Public Function ShareWindowsPath(ByVal share As XElement) As String
        Dim p As String = Attr(share, "path")
        If p = "" AndAlso share.Attribute("path") Is Nothing Then p = "C:\" & Attr(share, "name")
        Return p
    End Function

    ''' <summary>Share type as NetShareEnum gives it: 0 disk, 1 printer, 3 IPC; special (admin) shares add &H80000000.</summary>
    Public Function ShareTypeCode(ByVal share As XElement) As Integer
        Dim code As Integer
        Select Case Attr(share, "type").ToLowerInvariant()
            Case "printer", "print" : code = 1
            Case "ipc" : code = 3
            Case Else : code = 0
        End Select
        If Attr(share, "name").EndsWith("$") AndAlso Attr(share, "special") <> "false" AndAlso (code = 3 OrElse Attr(share, "name").Length = 2 OrElse Same(Attr(share, "name"), "ADMIN$")) Then code = code Or &H80000000
        Return code
    End Function

    ''' <summary>The share type in the words of 005's share criteria ("Folder Share", "Admin Share" = type &amp;H80000000, as 003's SHARES_ADMIN).</summary>
    Public Function ShareTypeText(ByVal share As XElement) As String
        Dim code As Integer = ShareTypeCode(share)
        Select Case code And &HFF
            Case 1 : Return "Printer"
            Case 3 : Return "IPC"
            Case Else : Return If(code = &H80000000, "Admin Share", "Folder Share")
        End Select
    End Function

#Region "Accounts"

    ''' <summary>Accounts of a domain or a computer (Account elements directly under it).</summary>
    Public Function Accounts(ByVal domainOrComputer As String) As List(Of XElement)
        Dim holder As XElement = FindDomain(domainOrComputer)
        If holder Is Nothing OrElse (holder IsNot Nothing AndAlso FindComputer(domainOrComputer) IsNot Nothing AndAlso Not Same(Attr(holder, "name"), BareName(domainOrComputer))) Then
            holder = FindComputer(domainOrComputer)
        End If
        If holder Is Nothing Then Return New List(Of XElement)
        Return holder.Elements("Account").ToList()
    End Function

    Public Function IsGroup(ByVal account As XElement) As Boolean
        Return Attr(account, "type").ToLowerInvariant().Contains("group")
    End Function

    ''' <summary>Name of the domain or computer that holds an account.</summary>
    Public Function AuthorityOf(ByVal account As XElement) As String
        If account Is Nothing OrElse account.Parent Is Nothing Then Return ""
        Return Attr(account.Parent, "name")
    End Function

    ''' <summary>Well-known SIDs that no domain holds: name and authority.</summary>
    Private Function WellKnown(ByVal sid As String, ByRef authority As String) As String
        authority = "BUILTIN"
        Select Case sid.ToUpperInvariant()
            Case "S-1-1-0" : authority = "" : Return "Everyone"
            Case "S-1-3-0" : authority = "" : Return "CREATOR OWNER"
            Case "S-1-3-1" : authority = "" : Return "CREATOR GROUP"
            Case "S-1-5-18" : authority = "NT AUTHORITY" : Return "SYSTEM"
            Case "S-1-5-11" : authority = "NT AUTHORITY" : Return "Authenticated Users"
            Case "S-1-5-4" : authority = "NT AUTHORITY" : Return "INTERACTIVE"
            Case "S-1-5-2" : authority = "NT AUTHORITY" : Return "NETWORK"
            Case "S-1-5-32-544" : Return "Administrators"
            Case "S-1-5-32-545" : Return "Users"
            Case "S-1-5-32-546" : Return "Guests"
            Case "S-1-5-32-547" : Return "Power Users"
            Case "S-1-5-32-548" : Return "Account Operators"
            Case "S-1-5-32-549" : Return "Server Operators"
            Case "S-1-5-32-550" : Return "Print Operators"
            Case "S-1-5-32-551" : Return "Backup Operators"
        End Select
        authority = ""
        Return ""
    End Function

    ''' <summary>An account by its SID, anywhere in the network.</summary>
    Public Function FindAccountBySid(ByVal sid As String) As XElement
        Return Doc.Root.Descendants("Account").FirstOrDefault(Function(a) Same(Attr(a, "sid"), sid))
    End Function

    ''' <summary>Resolves a SID to name and authority (domain, computer, BUILTIN, NT AUTHORITY). False when unknown.</summary>
    Public Function LookupSid(ByVal sid As String, ByRef name As String, ByRef authority As String, Optional ByRef isGroupAccount As Boolean = False) As Boolean
        name = WellKnown(sid, authority)
        isGroupAccount = name <> ""
        If name <> "" Then Return True
        Dim a As XElement = FindAccountBySid(sid)
        If a IsNot Nothing Then
            name = Attr(a, "name") : authority = AuthorityOf(a) : isGroupAccount = IsGroup(a)
            Return True
        End If
        Dim c As XElement = FindComputerBySid(sid)
        If c Is Nothing Then Return False
        name = Attr(c, "name") & "$" : authority = Attr(DomainOf(c), "name") : isGroupAccount = False
        Return True
    End Function

    ''' <summary>A computer by the SID of its machine account (the sid attribute of Computer).</summary>
    Public Function FindComputerBySid(ByVal sid As String) As XElement
        Return Computers().FirstOrDefault(Function(c) Same(Attr(c, "sid"), sid))
    End Function

    ''' <summary>An account by "AUTHORITY\name" or by a bare name (searched in the given domain or computer first).</summary>
    Public Function FindAccount(ByVal accountName As String, Optional ByVal context As String = Nothing) As XElement
        Dim authority As String = "", n As String = accountName
        Dim i As Integer = accountName.IndexOf("\"c)
        If i >= 0 Then authority = accountName.Substring(0, i) : n = accountName.Substring(i + 1)
        If authority <> "" Then Return Accounts(authority).FirstOrDefault(Function(a) Same(Attr(a, "name"), n))
        If Not String.IsNullOrEmpty(context) Then
            Dim found As XElement = Accounts(context).FirstOrDefault(Function(a) Same(Attr(a, "name"), n))
            If found IsNot Nothing Then Return found
        End If
        Return Doc.Root.Descendants("Account").FirstOrDefault(Function(a) Same(Attr(a, "name"), n))
    End Function

    ''' <summary>Resolves "AUTHORITY\name" or a name to a SID string ("" when unknown).</summary>
    Public Function LookupName(ByVal accountName As String, Optional ByVal context As String = Nothing) As String
        Dim a As XElement = FindAccount(accountName, context)
        If a IsNot Nothing Then Return Attr(a, "sid")
        Dim n As String = accountName.Substring(accountName.IndexOf("\"c) + 1)
        If n.EndsWith("$") AndAlso FindComputer(n.TrimEnd("$"c)) IsNot Nothing Then Return Attr(FindComputer(n.TrimEnd("$"c)), "sid")
        For Each sid As String In New String() {"S-1-1-0", "S-1-3-0", "S-1-5-18", "S-1-5-11", "S-1-5-32-544", "S-1-5-32-545", "S-1-5-32-546", "S-1-5-32-547", "S-1-5-32-551"}
            Dim auth As String = ""
            If Same(WellKnown(sid, auth), n) Then Return sid
        Next
        Return ""
    End Function

    ''' <summary>Members of a group: Member elements name accounts ("AUTH\name", a name or a SID).</summary>
    Public Function Members(ByVal group As XElement) As List(Of XElement)
        Dim result As New List(Of XElement)
        If group Is Nothing Then Return result
        For Each m As XElement In group.Elements("Member")
            Dim v As String = m.Value.Trim()
            Dim a As XElement = If(v.StartsWith("S-", StringComparison.OrdinalIgnoreCase), FindAccountBySid(v), FindAccount(v, AuthorityOf(group)))
            If a IsNot Nothing Then result.Add(a)
        Next
        Return result
    End Function

    ''' <summary>Groups that directly hold an account.</summary>
    Public Function GroupsOf(ByVal account As XElement) As List(Of XElement)
        Return Doc.Root.Descendants("Account").Where(Function(g) IsGroup(g) AndAlso Members(g).Contains(account)).ToList()
    End Function

    ''' <summary>
    ''' True when an account is a member, directly or through nested groups, of a group: Everyone and
    ''' Authenticated Users hold every account; a BUILTIN SID (S-1-5-32-...) means that group of the
    ''' computer named (or of any computer, when none is).
    ''' </summary>
    Public Function IsMemberOf(ByVal accountSid As String, ByVal groupSid As String, Optional ByVal computerName As String = Nothing) As Boolean
        If Same(groupSid, "S-1-1-0") OrElse Same(groupSid, "S-1-5-11") Then Return True
        Dim account As XElement = FindAccountBySid(accountSid)
        If account Is Nothing Then Return False
        Dim groups As IEnumerable(Of XElement) = Doc.Root.Descendants("Account").Where(Function(g) IsGroup(g) AndAlso Same(Attr(g, "sid"), groupSid))
        If Not String.IsNullOrEmpty(computerName) AndAlso groupSid.StartsWith("S-1-5-32-") Then groups = groups.Where(Function(g) Same(AuthorityOf(g), BareName(computerName)))
        Dim seen As New HashSet(Of XElement)
        Dim pending As New Queue(Of XElement)(groups)
        While pending.Count > 0
            Dim g As XElement = pending.Dequeue()
            If Not seen.Add(g) Then Continue While
            For Each m As XElement In Members(g)
                If m Is account OrElse Same(Attr(m, "sid"), accountSid) Then Return True
                If IsGroup(m) Then pending.Enqueue(m)
            Next
        End While
        Return False
    End Function

    ''' <summary>Sub-folders of a network folder ("\\HOST\Share\a"), as network paths; Directory.GetDirectories on the share's local folder.</summary>
    Public Function GetDirectories(ByVal networkPath As String) As String()
        Return Directory.GetDirectories(LocalPath(networkPath)).Select(Function(d) networkPath.TrimEnd("\"c) & "\" & Path.GetFileName(d)).ToArray()
    End Function

    ''' <summary>Files of a network folder, as network paths.</summary>
    Public Function GetFiles(ByVal networkPath As String) As String()
        Return Directory.GetFiles(LocalPath(networkPath)).Select(Function(f) networkPath.TrimEnd("\"c) & "\" & Path.GetFileName(f)).ToArray()
    End Function

    Public Function FileExists(ByVal networkPath As String) As Boolean
        Return File.Exists(LocalPath(networkPath))
    End Function

    Public Function DirectoryExists(ByVal networkPath As String) As Boolean
        Return Directory.Exists(LocalPath(networkPath))
    End Function

    ''' <summary>"AUTHORITY\name" of an account.</summary>
    Public Function FullAccountName(ByVal account As XElement) As String
        Return AuthorityOf(account) & "\" & Attr(account, "name")
    End Function

#End Region

#Region "Security descriptors"

    ''' <summary>
    ''' The SDDL of a network or local path under a share: the Security entry for that path, else the
    ''' one of its parent made inheritable to it. "" when the path is under no share or the file gives
    ''' no descriptor for it or a folder above it.
    ''' </summary>
    Public Function GetSddl(ByVal anyPath As String, Optional ByVal computerName As String = Nothing) As String
        Dim share As XElement = Nothing, rest As String = ""
        If Not FindShareOfPath(anyPath, computerName, share, rest) Then Return ""
        Dim parts As List(Of String) = rest.Split(New Char() {"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries).ToList()
        Dim sd As String = SecurityEntry(share, "")
        Dim targetIsFile As Boolean = File.Exists(LocalPath(anyPath, computerName))
        For i As Integer = 0 To parts.Count - 1
            Dim rel As String = String.Join("\", parts.Take(i + 1))
            Dim own As String = SecurityEntry(share, rel)
            If own <> "" Then
                sd = own
            ElseIf sd <> "" Then
                sd = Inherit(sd, i < parts.Count - 1 OrElse Not targetIsFile)
            End If
        Next
        Return sd
    End Function

    Private Function SecurityEntry(ByVal share As XElement, ByVal rel As String) As String
        For Each s As XElement In share.Elements("Security")
            If Same(Attr(s, "path").Replace("/"c, "\"c).Trim("\"c), rel) Then Return Attr(s, "sddl")
        Next
        Return ""
    End Function

    ''' <summary>Finds the share a UNC path, a Windows path of a computer or a local path under a share's folder lies in.</summary>
    Private Function FindShareOfPath(ByVal anyPath As String, ByVal computerName As String, ByRef share As XElement, ByRef rest As String) As Boolean
        Dim host As String = "", shareName As String = ""
        If SplitUnc(anyPath, host, shareName, rest) Then
            share = FindShare(host, shareName)
            If share Is Nothing AndAlso shareName.Length = 2 AndAlso shareName.EndsWith("$") Then
                share = ShareByPath(shareName.Substring(0, 1) & ":\" & rest, host, rest)
            End If
        ElseIf anyPath.Length >= 2 AndAlso anyPath(1) = ":"c Then
            share = ShareByPath(anyPath, computerName, rest)
        Else
            Dim full As String = Path.GetFullPath(anyPath).TrimEnd(Path.DirectorySeparatorChar)
            For Each s As XElement In Doc.Root.Descendants("Share")
                Dim f As String = ShareFolder(s)
                If f <> "" AndAlso (full = f OrElse full.StartsWith(f & Path.DirectorySeparatorChar)) Then
                    share = s : rest = full.Substring(f.Length).Trim(Path.DirectorySeparatorChar)
                    Exit For
                End If
            Next
        End If
        Return share IsNot Nothing
    End Function

    ''' <summary>The descriptor a child gets from its parent: the parent's inheritable ACEs, marked inherited.</summary>
    Private Function Inherit(ByVal parentSddl As String, ByVal isFolder As Boolean) As String
        Dim parent As New RawSecurityDescriptor(parentSddl)
        Dim acl As New RawAcl(GenericAcl.AclRevision, 0)
        If parent.DiscretionaryAcl IsNot Nothing Then
            For Each ace As GenericAce In parent.DiscretionaryAcl
                Dim flags As AceFlags = ace.AceFlags
                Dim ci As Boolean = (flags And AceFlags.ContainerInherit) <> 0
                Dim oi As Boolean = (flags And AceFlags.ObjectInherit) <> 0
                Dim np As Boolean = (flags And AceFlags.NoPropagateInherit) <> 0
                Dim newFlags As AceFlags
                If isFolder Then
                    If ci Then
                        newFlags = If(np, AceFlags.None, flags And (AceFlags.ContainerInherit Or AceFlags.ObjectInherit))
                    ElseIf oi AndAlso Not np Then
                        newFlags = AceFlags.ObjectInherit Or AceFlags.InheritOnly
                    Else
                        Continue For
                    End If
                Else
                    If Not oi Then Continue For
                    newFlags = AceFlags.None
                End If
                Dim child As GenericAce = ace.Copy()
                child.AceFlags = newFlags Or AceFlags.Inherited
                acl.InsertAce(acl.Count, child)
            Next
        End If
        Dim sd As New RawSecurityDescriptor(ControlFlags.DiscretionaryAclPresent Or ControlFlags.SelfRelative, parent.Owner, parent.Group, Nothing, acl)
        Return sd.GetSddlForm(AccessControlSections.All)
    End Function

    ''' <summary>Stands in for Directory.GetAccessControl (which throws under Mono): the descriptor from the network file.</summary>
    Public Function GetDirectorySecurity(ByVal folderPath As String, Optional ByVal sections As AccessControlSections = AccessControlSections.Access Or AccessControlSections.Owner Or AccessControlSections.Group) As DirectorySecurity
        Dim ds As New DirectorySecurity()
        Dim sddl As String = GetSddl(folderPath)
        If sddl = "" Then Throw New UnauthorizedAccessException("No security descriptor in the network file for " & folderPath)
        ds.SetSecurityDescriptorSddlForm(sddl, sections)
        Return ds
    End Function

    ''' <summary>Stands in for File.GetAccessControl (which throws under Mono): the descriptor from the network file.</summary>
    Public Function GetFileSecurity(ByVal filePath As String, Optional ByVal sections As AccessControlSections = AccessControlSections.Access Or AccessControlSections.Owner Or AccessControlSections.Group) As FileSecurity
        Dim fs As New FileSecurity()
        Dim sddl As String = GetSddl(filePath)
        If sddl = "" Then Throw New UnauthorizedAccessException("No security descriptor in the network file for " & filePath)
        fs.SetSecurityDescriptorSddlForm(sddl, sections)
        Return fs
    End Function

    ''' <summary>Name of a SID as "AUTHORITY\name" (the SID itself when unknown).</summary>
    Public Function SidDisplayName(ByVal sid As String) As String
        Dim n As String = "", auth As String = ""
        If Not LookupSid(sid, n, auth) Then Return sid
        If auth = "" Then Return n
        Return auth & "\" & n
    End Function

#End Region

End Module

End Namespace
