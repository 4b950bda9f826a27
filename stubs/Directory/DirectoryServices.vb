' Stand-in for System.DirectoryServices' DirectoryEntry and DirectorySearcher with their results
' over Novell.Directory.Ldap (Mono's LDAP client) and Debian's slapd
' (ldap/start-slapd.sh). Mono's own DirectoryEntry throws on Guid, gives binary values (objectSid)
' as text, refuses "LDAP://RootDSE" and "DOMAIN\user" bind names and throws LDAP errors where the
' code expects the COM errors of Windows: declared at the global level, these classes are found
' before a file's Imports System.DirectoryServices; conversions join them with the sites that
' name System.DirectoryServices.DirectoryEntry/DirectorySearcher in full.
' SECURITY_LDAP_SERVER (host:port) is the directory server that every LDAP path's host (a domain
' controller or domain name of the sample network, or none) reaches; unset, the path's own host.
' Of the WinNT provider only the root's children (the domains of the network file) and a computer's or
' domain's group (WinNT://HOLDER/group: its class and IsMember, from the network file) are answered.
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports Novell.Directory.Ldap
Imports SDS = System.DirectoryServices

''' <summary>An object of the directory: LDAP://[host[:port]/][DN | RootDSE].</summary>
Public Class DirectoryEntry
    Implements IDisposable

    Public Const ServerVariable As String = "SECURITY_LDAP_SERVER"
    Private _properties As PropertyCollection

    Public Property Path As String = ""
    Public Property Username As String
    Public Property Password As String
    Public Property AuthenticationType As SDS.AuthenticationTypes = SDS.AuthenticationTypes.Secure

    Public Sub New()
    End Sub

    Public Sub New(ByVal path As String)
        Me.Path = path
    End Sub

    Public Sub New(ByVal path As String, ByVal username As String, ByVal password As String)
        Me.New(path)
        Me.Username = username
        Me.Password = password
    End Sub

    Public Sub New(ByVal path As String, ByVal username As String, ByVal password As String, ByVal authenticationType As SDS.AuthenticationTypes)
        Me.New(path, username, password)
        Me.AuthenticationType = authenticationType
    End Sub

    Public Shared Widening Operator CType(ByVal entry As SDS.DirectoryEntry) As DirectoryEntry
        If entry Is Nothing Then Return Nothing
        ' Password is write-only in .NET's reference assembly; Mono's has a getter.
        Dim password As Object = GetType(SDS.DirectoryEntry).GetProperty("Password").GetGetMethod()?.Invoke(entry, Nothing)
        Return New DirectoryEntry(entry.Path, entry.Username, CStr(password), entry.AuthenticationType)
    End Operator

    Public Shared Widening Operator CType(ByVal entry As DirectoryEntry) As SDS.DirectoryEntry
        If entry Is Nothing Then Return Nothing
        Return New SDS.DirectoryEntry(entry.Path, entry.Username, entry.Password, entry.AuthenticationType)
    End Operator

#Region "Path"
    ''' <summary>The host part of the path ("" when serverless).</summary>
    Friend ReadOnly Property Host As String
        Get
            Dim rest As String = AfterProvider()
            Dim slash As Integer = rest.IndexOf("/"c)
            Dim first As String = If(slash < 0, rest, rest.Substring(0, slash))
            If first.Contains("=") OrElse String.Equals(first, "RootDSE", StringComparison.OrdinalIgnoreCase) Then Return ""
            Return first
        End Get
    End Property

    ''' <summary>The DN part of the path ("RootDSE" for the root DSE).</summary>
    Friend ReadOnly Property DN As String
        Get
            Dim rest As String = AfterProvider()
            If Host = "" Then Return rest
            Return If(rest.Length > Host.Length, rest.Substring(Host.Length + 1), "")
        End Get
    End Property

    Friend ReadOnly Property IsRootDse As Boolean
        Get
            Return String.Equals(DN, "RootDSE", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>"WinNT" for the paths of the NT provider, of which only the domains and the groups of the network are answered.</summary>
    Friend ReadOnly Property Provider As String
        Get
            Dim p As String = If(Path, "")
            Dim i As Integer = p.IndexOf(":", StringComparison.Ordinal)
            Return If(i < 0, p, p.Substring(0, i)).ToUpperInvariant()
        End Get
    End Property

    Private Function AfterProvider() As String
        Dim p As String = If(Path, "")
        Dim i As Integer = p.IndexOf("://", StringComparison.Ordinal)
        If Provider <> "LDAP" AndAlso Provider <> "GC" AndAlso Provider <> "WINNT" Then
            Throw New COMException("Unknown error (0x80005000)", &H80005000)
        End If
        Return If(i < 0, "", p.Substring(i + 3))
    End Function

    ''' <summary>The path of another object on the same host.</summary>
    Friend Function PathOf(ByVal objectDn As String) As String
        Return "LDAP://" & If(Host = "", "", Host & "/") & objectDn
    End Function
#End Region

#Region "Connection"
    ''' <summary>A connection to the directory server, bound as Username (anonymous without one).</summary>
    Friend Function Connect() As LdapConnection
        If Provider = "WINNT" Then Throw New COMException("Unknown error (0x80005000)", &H80005000)
        Dim server As String = Environment.GetEnvironmentVariable(ServerVariable)
        If String.IsNullOrEmpty(server) Then server = If(Host = "", "localhost", Host)
        Dim port As Integer = 389
        Dim colon As Integer = server.LastIndexOf(":"c)
        If colon > 0 Then
            port = CInt(server.Substring(colon + 1))
            server = server.Substring(0, colon)
        End If
        Dim conn As New LdapConnection()
        Try
            conn.Connect(server, port)
        Catch ex As Exception
            Throw New COMException("The server is not operational.", &H8007203A)
        End Try
        If Not String.IsNullOrEmpty(Username) OrElse Not String.IsNullOrEmpty(Password) Then
            Try
                conn.Bind(BindName(conn, If(Username, "")), If(Password, ""))
            Catch ex As Exception
                Release(conn)
                If TypeOf ex Is COMException Then Throw
                Throw New COMException("Logon failure: unknown user name or bad password.", &H8007052E)
            End Try
        End If
        Return conn
    End Function

    ''' <summary>
    ''' Ends a connection. Novell's Disconnect aborts the connection's reader thread, and
    ''' Thread.Abort brings Mono 6.8 down now and then (xunit's test domain); so the socket is
    ''' shut down first (a closed one would throw in the reader), the reader thread reads the end of
    ''' the stream and ends by itself, and Disconnect has nothing left to abort.
    ''' </summary>
    Friend Shared Sub Release(ByVal conn As LdapConnection)
        Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim connection As Object = GetType(LdapConnection).GetField("conn", Flags)?.GetValue(conn)
        If connection IsNot Nothing Then
            Dim reader = TryCast(connection.GetType().GetField("reader", Flags)?.GetValue(connection), Threading.Thread)
            TryCast(connection.GetType().GetField("socket", Flags)?.GetValue(connection), Net.Sockets.TcpClient)?.Client?.Shutdown(Net.Sockets.SocketShutdown.Both)
            reader?.Join(2000)
        End If
        conn.Disconnect()
    End Sub

    ''' <summary>
    ''' The DN of a user name written as a DN, DOMAIN\name, name@domain or name (in the domain of
    ''' the path's host), as a domain controller finds it by sAMAccountName or userPrincipalName.
    ''' </summary>
    Private Function BindName(ByVal conn As LdapConnection, ByVal user As String) As String
        If user.Contains("=") Then Return user
        Dim domain As String = Host, name As String = user
        If user.Contains("\") Then
            domain = user.Substring(0, user.IndexOf("\"c))
            name = user.Substring(user.IndexOf("\"c) + 1)
        End If
        Dim filter As String = "(|(sAMAccountName=" & Escape(name) & ")(userPrincipalName=" & Escape(user) & "))"
        Dim found As LdapEntry = FindFirst(conn, NamingContextOf(conn, domain), filter, "1.1")
        If found Is Nothing Then Throw New COMException("Logon failure: unknown user name or bad password.", &H8007052E)
        Return found.DN
    End Function

    Friend Shared Function Escape(ByVal value As String) As String
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29")
    End Function

    ''' <summary>A DN as Active Directory writes it (CN=x,DC=y): slapd gives the attribute types in lower case.</summary>
    Friend Shared Function AdDn(ByVal dn As String) As String
        Return Text.RegularExpressions.Regex.Replace(dn, "(^|,)([A-Za-z]+)=", Function(m) m.Groups(1).Value & m.Groups(2).Value.ToUpperInvariant() & "=")
    End Function

    Friend Shared Function FindFirst(ByVal conn As LdapConnection, ByVal base As String, ByVal filter As String, ParamArray attrs As String()) As LdapEntry
        Dim results As LdapSearchResults = conn.Search(base, LdapConnection.SCOPE_SUB, filter, attrs, False)
        Return If(results.hasMore(), results.next(), Nothing)
    End Function

    ''' <summary>A value of the server's root DSE.</summary>
    Friend Shared Function RootValues(ByVal conn As LdapConnection, ByVal name As String) As String()
        Dim root As LdapEntry = conn.Read("", New String() {name})
        Dim a As LdapAttribute = root.getAttribute(name)
        Return If(a Is Nothing, New String() {}, a.StringValueArray)
    End Function

    ''' <summary>
    ''' The naming context of the domain that a name stands for: the NetBIOS or DNS name of a domain
    ''' (its crossRef), or the name or DNS host name of one of its computers; else, and for no name,
    ''' the server's default naming context.
    ''' </summary>
    Friend Shared Function NamingContextOf(ByVal conn As LdapConnection, ByVal name As String) As String
        If Not String.IsNullOrEmpty(name) Then
            Dim n As String = Escape(name.Split(":"c)(0))
            For Each context As String In RootValues(conn, "namingContexts")
                Dim found As LdapEntry = FindFirst(conn, context, "(|(&(objectClass=crossRef)(|(nETBIOSName=" & n & ")(dnsRoot=" & n & ")))(&(objectClass=computer)(|(cn=" & n & ")(dNSHostName=" & n & "))))", "nCName")
                If found IsNot Nothing Then
                    Dim nc As LdapAttribute = found.getAttribute("nCName")
                    Return AdDn(If(nc Is Nothing, context, nc.StringValue))
                End If
            Next
        End If
        Return AdDn(If(RootValues(conn, "defaultNamingContext").FirstOrDefault(), ""))
    End Function

    ''' <summary>The crossRef (CN=x,CN=Partitions,CN=Configuration,root) of a domain's naming context.</summary>
    Friend Shared Function CrossRefOf(ByVal conn As LdapConnection, ByVal namingContext As String) As LdapEntry
        For Each context As String In RootValues(conn, "namingContexts")
            Dim found As LdapEntry = FindFirst(conn, context, "(&(objectClass=crossRef)(nCName=" & Escape(namingContext) & "))", "nCName", "dnsRoot", "nETBIOSName")
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function
#End Region

#Region "Values"
    ''' <summary>The values of an attribute as Active Directory's provider gives them: Byte() for binary, Integer/Long for numbers.</summary>
    Friend Shared Function Values(ByVal attribute As LdapAttribute) As Object()
        Select Case attribute.Name.ToLowerInvariant()
            Case "objectsid", "objectguid"
                Return attribute.ByteValueArray.Select(Function(v) CObj(ToBytes(v))).ToArray()
            Case "useraccountcontrol", "grouptype", "samaccounttype"
                Return attribute.StringValueArray.Select(Function(v) CObj(CInt(v))).ToArray()
            Case "lastlogon", "lastlogontimestamp", "pwdlastset", "accountexpires"
                Return attribute.StringValueArray.Select(Function(v) CObj(CLng(v))).ToArray()
            Case Else
                Return attribute.StringValueArray.Select(Function(v) CObj(v)).ToArray()
        End Select
    End Function

    Private Shared Function ToBytes(ByVal value As SByte()) As Byte()
        Dim b(value.Length - 1) As Byte
        Buffer.BlockCopy(value, 0, b, 0, value.Length)
        Return b
    End Function

    ''' <summary>
    ''' An entry's attributes by lower-case name (only the wanted ones when names are given), with
    ''' Active Directory's "name" (the RDN's value), "distinguishedName" and "adspath".
    ''' </summary>
    Friend Shared Function ReadAttributes(ByVal entry As LdapEntry, ByVal wanted As ICollection(Of String), ByVal path As String) As Dictionary(Of String, Object())
        Dim all As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)
        For Each a As LdapAttribute In entry.getAttributeSet()
            all(a.Name.ToLowerInvariant()) = Values(a)
        Next
        If entry.DN <> "" Then
            Dim rdn As String = entry.DN.Split(","c)(0)
            all("name") = New Object() {rdn.Substring(rdn.IndexOf("="c) + 1)}
            all("distinguishedname") = New Object() {AdDn(entry.DN)}
        End If
        If wanted IsNot Nothing AndAlso wanted.Count > 0 Then
            all = all.Where(Function(p) wanted.Contains(p.Key, StringComparer.OrdinalIgnoreCase)).ToDictionary(Function(p) p.Key, Function(p) p.Value, StringComparer.OrdinalIgnoreCase)
        End If
        all("adspath") = New Object() {path}
        Return all
    End Function
#End Region

#Region "Members"
    ''' <summary>Reads the object (binds, so a wrong password or a missing object throws here).</summary>
    Private Function Load(ByVal names As String()) As Dictionary(Of String, Object())
        Dim conn As LdapConnection = Connect()
        Try
            If IsRootDse Then Return RootDse(conn)
            Dim target As String = If(DN = "", NamingContextOf(conn, Host), DN)
            Dim entry As LdapEntry
            Try
                entry = conn.Read(target, names)
            Catch ex As LdapException When ex.ResultCode = LdapException.NO_SUCH_OBJECT
                Throw New COMException("There is no such object on the server.", &H80072030)
            End Try
            Return ReadAttributes(entry, Nothing, PathOf(AdDn(entry.DN)))
        Finally
            Release(conn)
        End Try
    End Function

    ''' <summary>The root DSE, its naming contexts those of the domain the path's host serves.</summary>
    Private Function RootDse(ByVal conn As LdapConnection) As Dictionary(Of String, Object())
        Dim values As Dictionary(Of String, Object()) = ReadAttributes(conn.Read("", New String() {"*", "+"}), Nothing, Path)
        Dim nc As String = NamingContextOf(conn, Host)
        Dim crossRef As LdapEntry = CrossRefOf(conn, nc)
        values("defaultnamingcontext") = New Object() {nc}
        If crossRef IsNot Nothing Then
            Dim configuration As String = AdDn(crossRef.DN)
            configuration = configuration.Substring(configuration.IndexOf(","c) + 1)
            configuration = configuration.Substring(configuration.IndexOf(","c) + 1)
            values("configurationnamingcontext") = New Object() {configuration}
            values("rootdomainnamingcontext") = New Object() {configuration.Substring(configuration.IndexOf(","c) + 1)}
        End If
        Return values
    End Function

    Public ReadOnly Property Properties As PropertyCollection
        Get
            If _properties Is Nothing Then _properties = New PropertyCollection(Load(New String() {"*"}))
            Return _properties
        End Get
    End Property

    Public Sub RefreshCache()
        _properties = New PropertyCollection(Load(New String() {"*"}))
    End Sub

    Public Sub RefreshCache(ByVal propertyNames As String())
        _properties = New PropertyCollection(Load(propertyNames))
    End Sub

    ''' <summary>objectGUID, or slapd's entryUUID.</summary>
    Public ReadOnly Property Guid As Guid
        Get
            Dim values As Dictionary(Of String, Object()) = Load(New String() {"objectGUID", "entryUUID"})
            If values.ContainsKey("objectguid") Then Return New Guid(CType(values("objectguid")(0), Byte()))
            If values.ContainsKey("entryuuid") Then Return New Guid(CStr(values("entryuuid")(0)))
            Return Guid.Empty
        End Get
    End Property

    ''' <summary>The RDN ("CN=Users").</summary>
    Public ReadOnly Property Name As String
        Get
            If Provider = "WINNT" Then Return AfterProvider().Split("/"c).Last()
            Dim values As Dictionary(Of String, Object()) = Load(New String() {"1.1"})
            If IsRootDse Then Return "RootDSE"
            Return CStr(values("distinguishedname")(0)).Split(","c)(0)
        End Get
    End Property

    ''' <summary>The most specific object class.</summary>
    Public ReadOnly Property SchemaClassName As String
        Get
            If Provider = "WINNT" AndAlso WindowsNetwork.NetworkHost.FindDomain(Name) IsNot Nothing Then Return "Domain"
            If Provider = "WINNT" AndAlso WindowsNetwork.NetworkHost.IsGroup(WinNTAccount(Path)) Then Return "Group"
            Dim classes As Object() = Load(New String() {"objectClass"})("objectclass")
            Return CStr(classes(classes.Length - 1))
        End Get
    End Property

    ''' <summary>The objects one level below (of "WinNT:", the domains of the network).</summary>
    Public ReadOnly Property Children As IEnumerable(Of DirectoryEntry)
        Get
            If Provider = "WINNT" AndAlso AfterProvider() = "" Then
                Return WindowsNetwork.NetworkHost.Domains().Select(Function(d) New DirectoryEntry("WinNT://" & d.Attribute("name").Value, Username, Password)).ToList()
            End If
            Dim searcher As New DirectorySearcher(Me) With {.SearchScope = SDS.SearchScope.OneLevel}
            searcher.PropertiesToLoad.Add("1.1")
            Return searcher.FindAll().Cast(Of SearchResult)().Select(Function(r) r.GetDirectoryEntry()).ToList()
        End Get
    End Property

    ''' <summary>
    ''' The group methods of ADSI's IADsGroup: "IsMember"(member's path) - whether the member
    ''' attribute holds that object; "Members" - the paths of the objects it holds. Of a WinNT group, IsMember
    ''' (WinNT://HOLDER/name) by the group's members in the network file.
    ''' </summary>
    Public Function Invoke(ByVal methodName As String, ParamArray args As Object()) As Object
        If Provider = "WINNT" AndAlso methodName.ToLowerInvariant() = "ismember" Then Return WindowsNetwork.NetworkHost.Members(WinNTAccount(Path)).Contains(WinNTAccount(CStr(args(0))))
        Dim members As IEnumerable(Of String) = Properties("member").Cast(Of String)()
        Select Case methodName.ToLowerInvariant()
            Case "ismember"
                Dim memberDn As String = New DirectoryEntry(CStr(args(0))).DN
                Return members.Any(Function(m) String.Equals(m, memberDn, StringComparison.OrdinalIgnoreCase))
            Case "members"
                Return members.Select(Function(m) PathOf(m)).ToList()
            Case Else
                Throw New COMException("Unknown name.", &H80020006)
        End Select
    End Function

    ''' <summary>The account of the network file that a WinNT path "WinNT://HOLDER/name" names (Nothing when none).</summary>
    Private Shared Function WinNTAccount(ByVal winNTPath As String) As XElement
        Dim parts As String() = New DirectoryEntry(winNTPath).AfterProvider().Split("/"c)
        Return If(parts.Length = 2, WindowsNetwork.NetworkHost.FindAccount(parts(0) & "\" & parts(1)), Nothing)
    End Function

    Public Sub Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
#End Region

    ''' <summary>An entry's properties by name (any case); a missing one is empty.</summary>
    Public Class PropertyCollection
        Inherits ResultPropertyCollection

        Friend Sub New(ByVal values As Dictionary(Of String, Object()))
            MyBase.New(values)
        End Sub

        Default Public Shadows ReadOnly Property Item(ByVal propertyName As String) As PropertyValueCollection
            Get
                Dim v As Object() = Nothing
                Return New PropertyValueCollection(If(_values.TryGetValue(propertyName, v), v, New Object() {}))
            End Get
        End Property
    End Class

    ''' <summary>The values of one property; Value is the one value, an array of several, or Nothing.</summary>
    Public Class PropertyValueCollection
        Inherits ResultPropertyValueCollection

        Friend Sub New(ByVal values As Object())
            MyBase.New(values)
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Select Case Count
                    Case 0 : Return Nothing
                    Case 1 : Return Me(0)
                    Case Else : Return Me.Cast(Of Object)().ToArray()
                End Select
            End Get
        End Property
    End Class
End Class

''' <summary>A search below (or, with AttributeScopeQuery, through a DN attribute of) SearchRoot.</summary>
Public Class DirectorySearcher
    Implements IDisposable

    Public Property SearchRoot As DirectoryEntry
    Public Property Filter As String = "(objectClass=*)"
    Public ReadOnly Property PropertiesToLoad As New StringCollection()
    Public Property SearchScope As SDS.SearchScope = SDS.SearchScope.Subtree
    Public Property PageSize As Integer
    Public Property SizeLimit As Integer
    Public Property CacheResults As Boolean = True
    Public Property AttributeScopeQuery As String = ""

    Public Sub New()
        Me.New(Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal searchRoot As DirectoryEntry)
        Me.New(searchRoot, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal filter As String)
        Me.New(Nothing, filter, Nothing)
    End Sub

    Public Sub New(ByVal searchRoot As DirectoryEntry, ByVal filter As String)
        Me.New(searchRoot, filter, Nothing)
    End Sub

    Public Sub New(ByVal searchRoot As DirectoryEntry, ByVal filter As String, ByVal propertiesToLoad As String())
        Me.SearchRoot = If(searchRoot, New DirectoryEntry("LDAP://"))
        If filter IsNot Nothing Then Me.Filter = filter
        If propertiesToLoad IsNot Nothing Then Me.PropertiesToLoad.AddRange(propertiesToLoad)
    End Sub

    Public Shared Widening Operator CType(ByVal searcher As SDS.DirectorySearcher) As DirectorySearcher
        If searcher Is Nothing Then Return Nothing
        Dim s As New DirectorySearcher(searcher.SearchRoot, searcher.Filter, searcher.PropertiesToLoad.Cast(Of String)().ToArray())
        s.SearchScope = searcher.SearchScope
        Return s
    End Operator

    Public Function FindOne() As SearchResult
        Return FindAll().Cast(Of SearchResult)().FirstOrDefault()
    End Function

    Public Function FindAll() As SearchResultCollection
        Dim conn As LdapConnection = SearchRoot.Connect()
        Try
            Dim root As String = If(SearchRoot.DN = "" OrElse SearchRoot.IsRootDse, DirectoryEntry.NamingContextOf(conn, SearchRoot.Host), SearchRoot.DN)
            Dim wanted As List(Of String) = PropertiesToLoad.Cast(Of String)().ToList()
            Dim attrs As String() = If(wanted.Count = 0, New String() {"*"}, wanted.ToArray())
            ' Active Directory takes blanks between the parentheses of a filter; LDAP's syntax does not.
            Dim ldapFilter As String = Text.RegularExpressions.Regex.Replace(If(Filter, "(objectClass=*)").Trim(), "(?<=[()&|!])\s+|\s+(?=[()])", "")
            Dim found As New List(Of SearchResult)
            Dim add = Sub(e As LdapEntry)
                          Dim p As String = SearchRoot.PathOf(DirectoryEntry.AdDn(e.DN))
                          found.Add(New SearchResult(p, DirectoryEntry.ReadAttributes(e, wanted, p), SearchRoot))
                      End Sub
            If AttributeScopeQuery <> "" Then
                Dim a As LdapAttribute = conn.Read(root, New String() {AttributeScopeQuery}).getAttribute(AttributeScopeQuery)
                For Each target As String In If(a Is Nothing, New String() {}, a.StringValueArray)
                    Dim r As LdapSearchResults = conn.Search(target, LdapConnection.SCOPE_BASE, ldapFilter, attrs, False)
                    If r.hasMore() Then add(r.next())
                Next
            Else
                Dim scope As Integer = If(SearchScope = SDS.SearchScope.Base, LdapConnection.SCOPE_BASE, If(SearchScope = SDS.SearchScope.OneLevel, LdapConnection.SCOPE_ONE, LdapConnection.SCOPE_SUB))
                Dim constraints As New LdapSearchConstraints() With {.MaxResults = If(SizeLimit > 0, SizeLimit, 0)}
                Dim r As LdapSearchResults = conn.Search(root, scope, ldapFilter, attrs, False, constraints)
                While r.hasMore()
                    add(r.next())
                End While
            End If
            Return New SearchResultCollection(found)
        Finally
            DirectoryEntry.Release(conn)
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class SearchResultCollection
    Inherits ReadOnlyCollectionBase
    Implements IDisposable

    Friend Sub New(ByVal results As IEnumerable(Of SearchResult))
        InnerList.AddRange(results.ToList())
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As SearchResult
        Get
            Return CType(InnerList(index), SearchResult)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class SearchResult
    Private ReadOnly _root As DirectoryEntry

    Public ReadOnly Property Path As String
    Public ReadOnly Property Properties As ResultPropertyCollection

    Friend Sub New(ByVal path As String, ByVal values As Dictionary(Of String, Object()), ByVal root As DirectoryEntry)
        Me.Path = path
        Properties = New ResultPropertyCollection(values)
        _root = root
    End Sub

    Public Function GetDirectoryEntry() As DirectoryEntry
        Return New DirectoryEntry(Path, _root.Username, _root.Password, _root.AuthenticationType)
    End Function
End Class

''' <summary>A result's properties by name (any case); a missing one is empty.</summary>
Public Class ResultPropertyCollection
    Protected ReadOnly _values As Dictionary(Of String, Object())

    Friend Sub New(ByVal values As Dictionary(Of String, Object()))
        _values = values
    End Sub

    Default Public ReadOnly Property Item(ByVal name As String) As ResultPropertyValueCollection
        Get
            Dim v As Object() = Nothing
            Return New ResultPropertyValueCollection(If(_values.TryGetValue(name, v), v, New Object() {}))
        End Get
    End Property

    Public ReadOnly Property PropertyNames As ICollection
        Get
            Return _values.Keys.ToList()
        End Get
    End Property

    Public Function Contains(ByVal propertyName As String) As Boolean
        Return _values.ContainsKey(propertyName)
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return _values.Count
        End Get
    End Property
End Class

Public Class ResultPropertyValueCollection
    Inherits ReadOnlyCollectionBase

    Friend Sub New(ByVal values As Object())
        InnerList.AddRange(values)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            Return InnerList(index)
        End Get
    End Property

    Public Function Contains(ByVal value As Object) As Boolean
        Return InnerList.Contains(value)
    End Function
End Class
