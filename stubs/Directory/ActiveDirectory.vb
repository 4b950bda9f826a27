' Stand-in for System.DirectoryServices.ActiveDirectory (DirectoryContext, Forest, Domain,
' DomainCollection), which Mono does not implement: the members that
' 002 calls, answered from the directory (slapd, ldap/start-slapd.sh) through DirectoryEntry of
' stubs/Directory/DirectoryServices.vb: a domain is a crossRef of CN=Partitions of its forest's
' configuration. Members of a module in 002's namespace NTFSAuditorCommon (002 alone uses them),
' the classes are found there before a file's Imports System.DirectoryServices.ActiveDirectory,
' while a part that imports NTFSAuditorCommon still finds its own Domain first (005's
' NTFSAuditorManager.Domain: types of imported namespaces come before their modules' members).
Imports Novell.Directory.Ldap

<Assembly: Runtime.CompilerServices.InternalsVisibleTo("NTFSAuditorCommon")>

Namespace NTFSAuditorCommon

Friend Module ActiveDirectoryStandIn

Friend Enum DirectoryContextType
    Domain = 0
    Forest = 1
    DirectoryServer = 2
    ConfigurationSet = 3
    ApplicationPartition = 4
End Enum

''' <summary>A domain, forest or domain controller by name, with the credentials to reach it.</summary>
Friend Class DirectoryContext
    Public ReadOnly Property ContextType As DirectoryContextType
    Public ReadOnly Property Name As String
    Public ReadOnly Property UserName As String
    Friend ReadOnly Property Password As String

    Public Sub New(ByVal contextType As DirectoryContextType, ByVal name As String)
        Me.New(contextType, name, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal contextType As DirectoryContextType, ByVal name As String, ByVal username As String, ByVal password As String)
        Me.ContextType = contextType
        Me.Name = name
        Me.UserName = username
        Me.Password = password
    End Sub

    ''' <summary>The naming context of the domain the context names, and its crossRef (binds with the context's credentials).</summary>
    Friend Function Find(ByRef crossRef As LdapEntry) As String
        Dim conn As LdapConnection = New DirectoryEntry("LDAP://" & If(Name, ""), UserName, Password).Connect()
        Try
            Dim nc As String = DirectoryEntry.NamingContextOf(conn, Name)
            crossRef = DirectoryEntry.CrossRefOf(conn, nc)
            If crossRef Is Nothing Then Throw New ActiveDirectoryObjectNotFoundException("The specified domain or forest does not exist or could not be contacted.")
            Return nc
        Finally
            DirectoryEntry.Release(conn)
        End Try
    End Function
End Class

Friend Class ActiveDirectoryObjectNotFoundException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Friend Class Domain
    Implements IDisposable

    Private ReadOnly _context As DirectoryContext
    Private ReadOnly _namingContext As String

    ''' <summary>The domain's DNS name.</summary>
    Public ReadOnly Property Name As String

    Friend Sub New(ByVal context As DirectoryContext, ByVal namingContext As String, ByVal name As String)
        _context = context
        _namingContext = namingContext
        Me.Name = name
    End Sub

    Public Shared Function GetDomain(ByVal context As DirectoryContext) As Domain
        Dim crossRef As LdapEntry = Nothing
        Dim nc As String = context.Find(crossRef)
        Return New Domain(context, nc, crossRef.getAttribute("dnsRoot").StringValue)
    End Function

    ''' <summary>The domain object (LDAP://server/DC=...), with the context's credentials.</summary>
    Public Function GetDirectoryEntry() As DirectoryEntry
        Dim server As String = If(_context.ContextType = DirectoryContextType.DirectoryServer, _context.Name, Name)
        Return New DirectoryEntry("LDAP://" & If(String.IsNullOrEmpty(server), "", server & "/") & _namingContext, _context.UserName, _context.Password)
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Friend Class DomainCollection
    Inherits ReadOnlyCollectionBase

    Friend Sub New(ByVal domains As IEnumerable(Of Domain))
        InnerList.AddRange(domains.ToList())
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Domain
        Get
            Return CType(InnerList(index), Domain)
        End Get
    End Property
End Class

Friend Class Forest
    Implements IDisposable

    Private ReadOnly _context As DirectoryContext
    Private ReadOnly _partitions As String

    ''' <summary>The DNS name of the forest's root domain.</summary>
    Public ReadOnly Property Name As String

    Private Sub New(ByVal context As DirectoryContext, ByVal partitions As String, ByVal name As String)
        _context = context
        _partitions = partitions
        Me.Name = name
    End Sub

    ''' <summary>The forest of the domain, forest or domain controller that the context names.</summary>
    Public Shared Function GetForest(ByVal context As DirectoryContext) As Forest
        Dim crossRef As LdapEntry = Nothing
        context.Find(crossRef)
        Dim dn As String = DirectoryEntry.AdDn(crossRef.DN)
        Dim partitions As String = dn.Substring(dn.IndexOf(","c) + 1)
        Dim root As String = partitions.Substring(partitions.IndexOf(","c) + 1)
        root = root.Substring(root.IndexOf(","c) + 1)
        Dim conn As LdapConnection = New DirectoryEntry("LDAP://" & If(context.Name, ""), context.UserName, context.Password).Connect()
        Try
            Return New Forest(context, partitions, DirectoryEntry.CrossRefOf(conn, root).getAttribute("dnsRoot").StringValue)
        Finally
            DirectoryEntry.Release(conn)
        End Try
    End Function

    Public Shared Function GetCurrentForest() As Forest
        Return GetForest(New DirectoryContext(DirectoryContextType.Forest, ""))
    End Function

    ''' <summary>The domains of the forest: the crossRefs of its partitions that have a NetBIOS name.</summary>
    Public ReadOnly Property Domains As DomainCollection
        Get
            Dim searcher As New DirectorySearcher(New DirectoryEntry("LDAP://" & If(String.IsNullOrEmpty(_context.Name), "", _context.Name & "/") & _partitions, _context.UserName, _context.Password), "(&(objectClass=crossRef)(nETBIOSName=*))", New String() {"nCName", "dnsRoot"})
            Return New DomainCollection(From r As SearchResult In searcher.FindAll()
                                        Let dns = CStr(r.Properties("dnsRoot")(0))
                                        Select New Domain(New DirectoryContext(DirectoryContextType.Domain, dns, _context.UserName, _context.Password), CStr(r.Properties("nCName")(0)), dns))
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

End Module

End Namespace
