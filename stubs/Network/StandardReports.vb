' Stand-ins for the product's report collectors NTFSSecurityAuditorRPT.ARKStandardReports,
' NTFSSecurityAuditorRPT.Resources, ARKRpt70.UsersGroups and ARKRpt70.SystemInfo:
' each reads the network stand-in (NetworkHost, the XML file) and writes the rows the
' standard and built-in reports read from the report store (DBFileName). A server source is written
' with DomainName " " and its bare name, a domain source with the domain and each computer's name.
Imports System.IO
Imports System.Security.AccessControl
Imports WindowsNetwork

Public MustInherit Class ReportCollector

    Public Property WndHandle As Integer
    Public Property ErrorLogFileName As String = ""
    Public Property DBFileName As String = ""
    Public Property IsMDB As Boolean = True
    Public Property ReportID As String = ""

    Friend Function Sink() As RowSink
        Return New RowSink(True, DBFileName)
    End Function

    ''' <summary>(DomainName, computer) pairs for a list of servers (isDomain False) or of domains (True).</summary>
    Protected Function Sources(ByVal list As Object, ByVal isDomain As Boolean) As List(Of KeyValuePair(Of String, XElement))
        Dim result As New List(Of KeyValuePair(Of String, XElement))
        For Each item As String In Items(list)
            If isDomain Then
                For Each c As XElement In NetworkHost.Computers(item)
                    result.Add(New KeyValuePair(Of String, XElement)(item, c))
                Next
            Else
                Dim c As XElement = NetworkHost.FindComputer(item)
                If c Is Nothing Then
                    LogError(ErrorLogFileName, 53, "The network path was not found: " & item, Me.GetType().Name)
                    Continue For
                End If
                result.Add(New KeyValuePair(Of String, XElement)(" ", c))
            End If
        Next
        Return result
    End Function

    ''' <summary>Sources for the Active Directory variants: servers with their domains.</summary>
    Protected Function AdSources(ByVal servers As Object, ByVal domains As Object) As List(Of KeyValuePair(Of String, XElement))
        Dim result As New List(Of KeyValuePair(Of String, XElement))
        Dim s As List(Of String) = Items(servers), d As List(Of String) = Items(domains)
        For i As Integer = 0 To s.Count - 1
            Dim c As XElement = NetworkHost.FindComputer(s(i))
            If c IsNot Nothing Then result.Add(New KeyValuePair(Of String, XElement)(If(i < d.Count, d(i), NetworkHost.Attr(NetworkHost.DomainOf(c), "name")), c))
        Next
        Return result
    End Function

    Protected Shared Function HostName(ByVal c As XElement) As String
        Return NetworkHost.Attr(c, "name")
    End Function

End Class

Namespace NTFSSecurityAuditorRPT

    <System.Runtime.InteropServices.ProgId("NTFSSecurityAuditorRPT.ARKStandardReports")>
    Public Class ARKStandardReports
        Inherits ReportCollector

        ''' <summary>Domain controller of a domain as "\\NAME" (the domain's controller, else a computer with role DC); 1355 when unknown.</summary>
        Public Function GetDCName(ByVal strDomainName As String, ByVal strServerName As Object, ByRef strDCName As String) As Integer
            Dim d As XElement = NetworkHost.FindDomain(strDomainName)
            If d Is Nothing Then Return 1355
            Dim dc As String = NetworkHost.Attr(d, "controller")
            If dc = "" Then dc = NetworkHost.Computers(strDomainName).Where(Function(c) NetworkHost.ServerType(c) = "DC").Select(Function(c) NetworkHost.Attr(c, "name")).FirstOrDefault()
            If String.IsNullOrEmpty(dc) Then Return 1355
            strDCName = "\\" & dc
            Return 0
        End Function

        Private Shared Function PrimaryDc(ByVal c As XElement) As Boolean
            Return String.Equals(NetworkHost.Attr(NetworkHost.DomainOf(c), "controller"), HostName(c), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The report's server type text.</summary>
        Private Shared Function ServerTypeText(ByVal c As XElement) As String
            If NetworkHost.ServerType(c) = "DC" Then Return If(PrimaryDc(c), "Primary Domain Controller", "Backup Domain Controller")
            If NetworkHost.Attr(c, "os").IndexOf("Server", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "Member Server"
            Return "Workstation"
        End Function

        ''' <summary>The report's OS type (the criteria texts of Reports.GetCriteria1), or the computer's osType attribute.</summary>
        Friend Shared Function OsTypeText(ByVal c As XElement) As String
            Dim t As String = NetworkHost.Attr(c, "osType")
            If t <> "" Then Return t
            Dim os As String = NetworkHost.Attr(c, "os").ToLowerInvariant()
            If os.Contains("server") Then
                If os.Contains("2008") OrElse os.Contains("2012") Then Return "Windows 2008 Server"
                If os.Contains("2003") Then Return "Windows 2003 Server"
                If os.Contains("2000") Then Return "Windows 2000 Server"
                Return "Windows NT Server"
            End If
            If os.Contains("windows 7") Then Return "Windows 7 Enterprise"
            If os.Contains("vista") Then Return "Windows Vista"
            If os.Contains("xp") Then Return "Windows XP Professional"
            If os.Contains("2000") Then Return "Windows 2000 Professional"
            Return "Windows NT Workstation"
        End Function

        Private Sub WriteMaster(ByVal s As RowSink, ByVal domain As String, ByVal c As XElement)
            s.Add("tblDomainMaster", "DomainName", domain, "ServerName", HostName(c), "ServerType", ServerTypeText(c), "OSType", OsTypeText(c), "ErrorNumber", 0)
        End Sub

        ''' <summary>Report1: trusted and trusting domains (tblTrust).</summary>
        Public Sub GetTrustDetails(ByVal varDomains As Object)
            Using s As RowSink = Sink()
                For Each domain As String In Items(varDomains)
                    Dim d As XElement = NetworkHost.FindDomain(domain)
                    If d Is Nothing Then Continue For
                    For Each t As XElement In d.Elements("Trust")
                        Dim dir As String = NetworkHost.Attr(t, "direction").ToLowerInvariant()
                        If dir <> "inbound" Then s.Add("tblTrust", "DomainName", domain, "TrustedDomain", NetworkHost.Attr(t, "domain"), "TrustType", "Trusted")
                        If dir <> "outbound" Then s.Add("tblTrust", "DomainName", domain, "TrustedDomain", NetworkHost.Attr(t, "domain"), "TrustType", "Trusting")
                    Next
                Next
            End Using
        End Sub

        Private Sub HostsInfo(ByVal sources As List(Of KeyValuePair(Of String, XElement)))
            Using s As RowSink = Sink()
                For Each p In sources
                    WriteMaster(s, p.Key, p.Value)
                    s.Add("tblOSDetails", "DomainName", p.Key, "ServerName", HostName(p.Value), "SPack", NetworkHost.Attr(p.Value, "servicePack"), "BNumber", NetworkHost.Attr(p.Value, "build"))
                Next
            End Using
        End Sub

        ''' <summary>Report2: computers with OS, server type, service pack and build (tblDomainMaster, tblOSDetails).</summary>
        Public Sub GetHostsInfo(ByVal varDomains As Object)
            HostsInfo(Sources(varDomains, True))
        End Sub

        Public Sub GetADHostInfo(ByVal varServers As Object, ByVal varDomains As Object, ByVal blnFlag As Boolean)
            HostsInfo(AdSources(varServers, varDomains))
        End Sub

        Private Sub OsType(ByVal sources As List(Of KeyValuePair(Of String, XElement)))
            Using s As RowSink = Sink()
                For Each p In sources
                    WriteMaster(s, p.Key, p.Value)
                Next
            End Using
        End Sub

        ''' <summary>Report3: computers with their OS type (tblDomainMaster).</summary>
        Public Sub GetOSType(ByVal varDomains As Object)
            OsType(Sources(varDomains, True))
        End Sub

        Public Sub GetADOSType(ByVal varServers As Object, ByVal varDomains As Object, ByVal blnFlag As Boolean)
            OsType(AdSources(varServers, varDomains))
        End Sub

        ''' <summary>Report4: domain controllers (tblDomainMaster).</summary>
        Public Sub GetDomainInfo(ByVal varDomains As Object)
            OsType(Sources(varDomains, True).Where(Function(p) NetworkHost.ServerType(p.Value) = "DC").ToList())
        End Sub

        ''' <summary>Writes tblDomainMaster and a row of the given table for each computer service whose name fits a category.</summary>
        Private Sub ServiceRows(ByVal sources As List(Of KeyValuePair(Of String, XElement)), ByVal table As String, ByVal column As String, ByVal categories As String(,))
            Using s As RowSink = Sink()
                For Each p In sources
                    WriteMaster(s, p.Key, p.Value)
                    For Each sv As XElement In p.Value.Elements("Service")
                        Dim names As String = (NetworkHost.Attr(sv, "name") & " " & NetworkHost.Attr(sv, "displayName")).ToLowerInvariant()
                        For i As Integer = 0 To categories.GetUpperBound(0)
                            If categories(i, 0).Split("|"c).Any(Function(k) names.Contains(k)) Then
                                s.Add(table, "DomainName", p.Key, "ServerName", HostName(p.Value), column, categories(i, 1), "ServiceName", NetworkHost.Attr(sv, "displayName"), "Status", NetworkHost.Attr(sv, "state"))
                            End If
                        Next
                    Next
                Next
            End Using
        End Sub

        Private Shared ReadOnly AppServerKinds As String(,) = {{"w3svc|iis", "IIS Server"}, {"msexchange|exchange", "Exchange Server"}, {"mssql|sql server", "SQL Server"}}
        Private Shared ReadOnly TcpServiceKinds As String(,) = {{"simptcp|simple tcp", "TCP/IP Services"}, {"tlntsvr|telnet", "Telnet Services"}, {"msftpsvc|ftp", "FTP Servcies"}}

        ''' <summary>Report5: IIS, Exchange and SQL servers (tblAppServers).</summary>
        Public Sub GetApplicationServers(ByVal varDomains As Object)
            ServiceRows(Sources(varDomains, True), "tblAppServers", "AppServer", AppServerKinds)
        End Sub

        Public Sub GetADApplicationServers(ByVal varServers As Object, ByVal varDomains As Object, ByVal blnFlag As Boolean)
            ServiceRows(AdSources(varServers, varDomains), "tblAppServers", "AppServer", AppServerKinds)
        End Sub

        ''' <summary>Report6: computers running TCP/IP, Telnet and FTP services (tblService).</summary>
        Public Sub GetServiceInfo(ByVal varDomains As Object)
            ServiceRows(Sources(varDomains, True), "tblService", "Service", TcpServiceKinds)
        End Sub

        Public Sub GetADServiceInfo(ByVal varServers As Object, ByVal varDomains As Object, ByVal blnFlag As Boolean)
            ServiceRows(AdSources(varServers, varDomains), "tblService", "Service", TcpServiceKinds)
        End Sub

        Private Sub AuditStatus(ByVal sources As List(Of KeyValuePair(Of String, XElement)))
            Using s As RowSink = Sink()
                For Each p In sources
                    WriteMaster(s, p.Key, p.Value)
                    Dim enabled As Boolean = p.Value.Elements("Audit").Any(Function(a) NetworkHost.Attr(a, "setting") <> "" AndAlso Not NetworkHost.Attr(a, "setting").StartsWith("No", StringComparison.OrdinalIgnoreCase))
                    s.Add("tblAudit", "DomainName", p.Key, "ServerName", HostName(p.Value), "AuditStatus", If(enabled, "Enabled", "Disabled"))
                Next
            End Using
        End Sub

        ''' <summary>Report7: auditing enabled or disabled (tblAudit).</summary>
        Public Sub GetAuditStatus(ByVal varDomains As Object)
            AuditStatus(Sources(varDomains, True))
        End Sub

        Public Sub GetADAuditStatus(ByVal varServers As Object, ByVal varDomains As Object, ByVal blnFlag As Boolean)
            AuditStatus(AdSources(varServers, varDomains))
        End Sub

    End Class

    <System.Runtime.InteropServices.ProgId("NTFSSecurityAuditorRPT.Resources")>
    Public Class Resources
        Inherits ReportCollector

        Public Property ReportStatusWndHandle As Integer
        Public Property FolderNameWndHandle As Integer
        Public Property ReportCancelStatus As Integer
        Public Property rsShareProp As Object
        Public Property rsShareSecurity As Object

        Private Function SinkFor(ByVal propTable As String, ByVal secTable As String) As RowSink
            Dim s As New RowSink(IsMDB, DBFileName)
            s.MapRecordset(propTable, rsShareProp)
            s.MapRecordset(secTable, rsShareSecurity)
            Return s
        End Function

        ''' <summary>Report16's share rows (tblShare) of servers or domains. With blnDeleteFirst (Report17's pass) the
        ''' sources' earlier rows are cleared first (on SQL Server the caller has cleared them) and their share
        ''' permissions (tblShareSecurity) are written as well.</summary>
        Public Sub GetAllShares(ByVal varSources As Object, ByVal varParam1 As Object, ByVal varParam2 As Object, ByVal blnDeleteFirst As Boolean, ByVal blnDomain As Boolean)
            Using s As RowSink = SinkFor("tblShare", "tblShareSecurity")
                For Each p In Sources(varSources, blnDomain)
                    If blnDeleteFirst Then
                        s.Execute("DELETE FROM tblShare WHERE DomainName = ? AND ServerName = ?", p.Key, HostName(p.Value))
                        s.Execute("DELETE FROM tblShareSecurity WHERE DomainName = ? AND ServerName = ?", p.Key, HostName(p.Value))
                    End If
                    For Each sh As XElement In p.Value.Elements("Share")
                        Dim name As String = NetworkHost.Attr(sh, "name")
                        If blnDeleteFirst Then
                            For Each row As String() In NTFSSecurityAuditorSupport.ARKInfo.SharePermissionRows(sh)
                                s.Add("tblShareSecurity", "DomainName", p.Key, "ServerName", HostName(p.Value), "SecShareName", name, "UserName", row(0), "Security", row(1))
                            Next
                        End If
                        s.Add("tblShare", "DomainName", p.Key, "ServerName", HostName(p.Value), "ShareName", name, "ShareType", NetworkHost.ShareTypeText(sh), "Comment", NetworkHost.Attr(sh, "remark"), "Path", NetworkHost.ShareWindowsPath(sh), "MaximumUses", If(NetworkHost.Attr(sh, "maxUses") = "", "Unlimited", NetworkHost.Attr(sh, "maxUses")))
                    Next
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Folder permissions (Report213 and the like) of the queued folders ("\\HOST\Share\path" or a
        ''' computer's Windows path): one properties row per folder, one security row per ACE; sub-folders
        ''' when the folder's flag in varIncludeSub is set, down to the folder's level (0 = all). With
        ''' blnHideIdentical a sub-folder or file with no explicit entry (the same permissions as its parent,
        ''' as 003's IsEqualACE_File decides) is left out.
        ''' </summary>
        Public Sub GetFolderPermissions(ByVal varFolders As Object, ByVal varIncludeSub As Object, ByVal varLevels As Object, ByVal strPropTable As String, ByVal strSecTable As String, ByVal blnHideIdentical As Boolean)
            Collect(varFolders, varIncludeSub, varLevels, strPropTable, strSecTable, blnHideIdentical, False)
        End Sub

        ''' <summary>As GetFolderPermissions, with the files of each folder.</summary>
        Public Sub GetFilePermissions(ByVal varFolders As Object, ByVal varIncludeSub As Object, ByVal varLevels As Object, ByVal strPropTable As String, ByVal strSecTable As String, ByVal blnHideIdentical As Boolean)
            Collect(varFolders, varIncludeSub, varLevels, strPropTable, strSecTable, blnHideIdentical, True)
        End Sub

        Private Sub Collect(ByVal varFolders As Object, ByVal varIncludeSub As Object, ByVal varLevels As Object, ByVal propTable As String, ByVal secTable As String, ByVal hideIdentical As Boolean, ByVal files As Boolean)
            Dim folders As List(Of String) = Items(varFolders), subs As List(Of String) = Items(varIncludeSub)
            Dim levels As New List(Of Integer)
            If varLevels IsNot Nothing AndAlso Not TypeOf varLevels Is String Then
                For Each o As Object In CType(varLevels, IEnumerable)
                    levels.Add(CInt(Val(If(o, 0))))
                Next
            End If
            Using s As RowSink = SinkFor(propTable, secTable)
                For i As Integer = 0 To folders.Count - 1
                    Dim folder As String = folders(i)
                    Dim host As String = "", share As String = "", rest As String = ""
                    NetworkHost.SplitUnc(folder, host, share, rest)
                    Dim local As String = NetworkHost.LocalPath(folder)
                    If Not Directory.Exists(local) Then
                        LogError(ErrorLogFileName, 3, "The system cannot find the path specified: " & folder, "Resources.GetFolderPermissions")
                        Continue For
                    End If
                    Dim maxDepth As Integer = If(i < levels.Count, levels(i), 0), includeSub As Boolean = i < subs.Count AndAlso CBool(subs(i))
                    Dim visit As Action(Of String, String, Integer) = Nothing
                    visit = Sub(localDir As String, netDir As String, depth As Integer)
                                Dim sddl As String = NetworkHost.GetSddl(netDir)
                                If sddl = "" Then LogError(ErrorLogFileName, 5, "Access is denied: " & netDir, "Resources.GetFolderPermissions")
                                Dim name As String = netDir.TrimEnd("\"c).Substring(netDir.TrimEnd("\"c).LastIndexOf("\"c) + 1)
                                Dim hidden As Boolean = depth > 0 AndAlso hideIdentical AndAlso SameAsParent(sddl)
                                If files Then
                                    If Not hidden Then
                                        s.Add(propTable, "Host Name", "\\" & host, "Share Name", share, "Folder/File Name", name, "Folder/File Type", "Folder", "Folder/File Path", netDir, "Owner", OwnerOf(sddl))
                                        WriteAces(s, secTable, host, share, name, netDir, sddl, True, True)
                                    End If
                                    For Each f As String In Directory.GetFiles(localDir).OrderBy(Function(x) x)
                                        Dim fNet As String = netDir & "\" & Path.GetFileName(f)
                                        Dim fSddl As String = NetworkHost.GetSddl(fNet)
                                        If hideIdentical AndAlso SameAsParent(fSddl) Then Continue For
                                        s.Add(propTable, "Host Name", "\\" & host, "Share Name", share, "Folder/File Name", Path.GetFileName(f), "Folder/File Type", "File", "Folder/File Path", netDir, "Owner", OwnerOf(fSddl))
                                        WriteAces(s, secTable, host, share, Path.GetFileName(f), netDir, fSddl, False, True)
                                    Next
                                ElseIf Not hidden Then
                                    s.Add(propTable, "Host Name", "\\" & host, "Share Name", share, "Sub-Folders", name, "Folder Path", netDir, "Owner", OwnerOf(sddl))
                                    WriteAces(s, secTable, host, share, name, netDir, sddl, True, False)
                                End If
                                If includeSub AndAlso (maxDepth = 0 OrElse depth < maxDepth) Then
                                    For Each d As String In Directory.GetDirectories(localDir).OrderBy(Function(x) x)
                                        visit(d, netDir & "\" & Path.GetFileName(d), depth + 1)
                                    Next
                                End If
                            End Sub
                    visit(local, folder.TrimEnd("\"c), 0)
                Next
            End Using
        End Sub

        ''' <summary>No explicit entry (003's IsEqualACE_File); an unreadable descriptor counts as its own.</summary>
        Private Shared Function SameAsParent(ByVal sddl As String) As Boolean
            Return sddl <> "" AndAlso Not AceRows(sddl, True).Any(Function(r) r(2) = "No")
        End Function

        Private Shared Sub WriteAces(ByVal s As RowSink, ByVal table As String, ByVal host As String, ByVal share As String, ByVal name As String, ByVal netPath As String, ByVal sddl As String, ByVal isFolder As Boolean, ByVal files As Boolean)
            For Each row As String() In AceRows(sddl, isFolder)
                Dim kind As String = If(row(2) = "Yes", "Inherited", "Explicit")
                If files Then
                    s.Add(table, "Host Name", "\\" & host, "SecShareName", share, "SecFolder/FileName", name, "SecFolder/FilePath", netPath, "User Name", row(0), "User/Group Name", row(0), "Security", row(1), "Inherited", row(2), "Apply To", row(3), "Access Type", row(4), "SID", row(5), "Type(Inherited & Explicit)", kind, "Type (Inherited & Explicit)", kind)
                Else
                    s.Add(table, "Host Name", "\\" & host, "SecShareName", share, "SecFolderName", name, "SecFolderPath", netPath, "User Name", row(0), "User/Group Name", row(0), "Security", row(1), "Inherited", row(2), "Apply To", row(3), "Access Type", row(4), "SID", row(5), "Type(Inherited & Explicit)", kind, "Type (Inherited & Explicit)", kind)
                End If
            Next
        End Sub

        ''' <summary>Report302: shared printers (tblPrinter).</summary>
        Public Sub GetPrinters(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each p In Sources(varSources, blnDomain)
                    For Each pr As XElement In p.Value.Elements("Printer")
                        s.Add("tblPrinter", "DomainName", p.Key, "ServerName", HostName(p.Value), "PrinterName", NetworkHost.Attr(pr, "name"), "ShareName", NetworkHost.Attr(pr, "share"), "PortName", NetworkHost.Attr(pr, "port"), "DriverName", NetworkHost.Attr(pr, "driver"), "Comment", NetworkHost.Attr(pr, "comment"))
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Report303: logical drives with capacity, used and free space in MB (tblDrive).</summary>
        Public Sub GetDrives(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each p In Sources(varSources, blnDomain)
                    For Each dr As XElement In p.Value.Elements("Drive")
                        Dim capacity As Double = Val(NetworkHost.Attr(dr, "capacity")), free As Double = Val(NetworkHost.Attr(dr, "free"))
                        s.Add("tblDrive", "DomainName", p.Key, "ServerName", HostName(p.Value), "Drive", NetworkHost.Attr(dr, "name"), "Capacity", capacity, "UsedSpace", CStr(capacity - free), "FreeSpace", CStr(free))
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Report304: scheduled tasks (tblScheduledTasks).</summary>
        Public Sub GetScheduledTasks(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each p In Sources(varSources, blnDomain)
                    For Each t As XElement In p.Value.Elements("Task")
                        s.Add("tblScheduledTasks", "DomainName", p.Key, "ServerName", HostName(p.Value), "TaskName", NetworkHost.Attr(t, "name"), "Application", NetworkHost.Attr(t, "application"), "RunAs", NetworkHost.Attr(t, "runAs"), "Schedule", NetworkHost.Attr(t, "schedule"), "NextRunTime", NetworkHost.Attr(t, "nextRun"), "LastRunTime", NetworkHost.Attr(t, "lastRun"), "Status", NetworkHost.Attr(t, "status"))
                    Next
                Next
            End Using
        End Sub

    End Class

End Namespace

Namespace ARKRpt70

    <System.Runtime.InteropServices.ProgId("ARKRpt70.SystemInfo")>
    Public Class SystemInfo
        Inherits ReportCollector

        ''' <summary>Report305: installed applications (tblInstalledApps).</summary>
        Public Sub GetApplications(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each p In Sources(varSources, blnDomain)
                    For Each a As XElement In p.Value.Elements("Application")
                        s.Add("tblInstalledApps", "DomainName", p.Key, "ServerName", HostName(p.Value), "ApplicationName", NetworkHost.Attr(a, "name"), "Version", NetworkHost.Attr(a, "version"), "Publisher", NetworkHost.Attr(a, "publisher"), "InstalledDate", NetworkHost.Attr(a, "installed"), "Path", NetworkHost.Attr(a, "path"))
                    Next
                Next
            End Using
        End Sub

    End Class

    <System.Runtime.InteropServices.ProgId("ARKRpt70.UsersGroups")>
    Public Class UsersGroups
        Inherits ReportCollector

        Private Const UF_ACCOUNTDISABLE As Integer = &H2
        Private Const UF_LOCKOUT As Integer = &H10
        Private Const UF_PASSWD_CANT_CHANGE As Integer = &H40
        Private Const UF_DONT_EXPIRE_PASSWD As Integer = &H10000
        Private Const UF_PASSWORD_EXPIRED As Integer = &H800000

        ''' <summary>Accounts a source holds: a domain's (on its computers' rows, the domain controller only) or a computer's own.</summary>
        Private Function AccountSources(ByVal list As Object, ByVal isDomain As Boolean) As List(Of Tuple(Of String, String, List(Of XElement)))
            Dim result As New List(Of Tuple(Of String, String, List(Of XElement)))
            For Each item As String In Items(list)
                If isDomain Then
                    Dim d As XElement = NetworkHost.FindDomain(item)
                    If d Is Nothing Then Continue For
                    result.Add(Tuple.Create(item, NetworkHost.Attr(d, "controller"), NetworkHost.Accounts(NetworkHost.Attr(d, "name"))))
                Else
                    Dim c As XElement = NetworkHost.FindComputer(item)
                    If c Is Nothing Then
                        LogError(ErrorLogFileName, 53, "The network path was not found: " & item, "UsersGroups")
                        Continue For
                    End If
                    Dim holder As String = If(NetworkHost.ServerType(c) = "DC", NetworkHost.Attr(NetworkHost.DomainOf(c), "name"), HostName(c))
                    result.Add(Tuple.Create(" ", HostName(c), NetworkHost.Accounts(holder)))
                End If
            Next
            Return result
        End Function

        Private Shared Function Flags(ByVal a As XElement) As Integer
            Return CInt(Val(NetworkHost.Attr(a, "flags")))
        End Function

        Private Shared Function UserType(ByVal a As XElement) As String
            Dim sid As String = NetworkHost.Attr(a, "sid")
            Dim rid As Integer = CInt(Val(sid.Substring(sid.LastIndexOf("-"c) + 1)))
            Return If(rid < 1000, "Built-in User", "Custom User")
        End Function

        ''' <summary>Report8/9/11/12/13 user rows (tbluser).</summary>
        Public Sub GetServerUsers(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each src In AccountSources(varSources, blnDomain)
                    For Each a As XElement In src.Item3.Where(Function(x) Not NetworkHost.IsGroup(x))
                        Dim f As Integer = Flags(a)
                        Dim status As String = If((f And UF_ACCOUNTDISABLE) <> 0, "Disabled", "Active")
                        Dim locked As String = If((f And UF_LOCKOUT) <> 0, "Locked Out", "Not Locked Out")
                        Dim groups As String = String.Join(", ", NetworkHost.GroupsOf(a).Select(Function(g) NetworkHost.Attr(g, "name")))
                        s.Add("tbluser", "DomainName", src.Item1, "ServerName", src.Item2, "GroupName", groups, "UserName", NetworkHost.Attr(a, "name"), "Type", UserType(a), "Status", status, "AccountStatus", locked, "Profile", NetworkHost.Attr(a, "fullName"), "ReportID", ReportID)
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Report8/10 group rows (tbluser).</summary>
        Public Sub GetServerGroups(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each src In AccountSources(varSources, blnDomain)
                    For Each g As XElement In src.Item3.Where(Function(x) NetworkHost.IsGroup(x))
                        s.Add("tbluser", "DomainName", src.Item1, "ServerName", src.Item2, "GroupName", NetworkHost.Attr(g, "name"), "Type", NTFSSecurityAuditorSupport.ARKInfo.AccountType(g, blnDomain), "ReportID", ReportID)
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Report13: one row per password option a user has (tbluser.PwdStatus).</summary>
        Public Sub GetPasswordSettings(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each src In AccountSources(varSources, blnDomain)
                    For Each a As XElement In src.Item3.Where(Function(x) Not NetworkHost.IsGroup(x))
                        Dim f As Integer = Flags(a)
                        Dim options As New List(Of String)
                        If (f And UF_DONT_EXPIRE_PASSWD) <> 0 Then options.Add("Password never expires")
                        If (f And UF_PASSWORD_EXPIRED) <> 0 Then options.Add("User must change password at next logon")
                        If (f And UF_PASSWD_CANT_CHANGE) <> 0 Then options.Add("User cannot change password")
                        For Each o As String In options
                            s.Add("tbluser", "DomainName", src.Item1, "ServerName", src.Item2, "UserName", NetworkHost.Attr(a, "name"), "Type", UserType(a), "PwdStatus", o, "ReportID", ReportID)
                        Next
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Report15: log-on rights (Privilege elements SeInteractiveLogonRight, SeServiceLogonRight, SeBatchLogonRight).</summary>
        Public Sub GetSplLogonUsers(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Dim rights As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"SeInteractiveLogonRight", "Log on locally"}, {"SeServiceLogonRight", "Log on as a service"}, {"SeBatchLogonRight", "Log on as a batch job"}}
            Using s As RowSink = Sink()
                For Each p In Sources(varSources, blnDomain)
                    For Each pr As XElement In p.Value.Elements("Privilege").Where(Function(x) rights.ContainsKey(NetworkHost.Attr(x, "name")))
                        Dim a As XElement = NetworkHost.FindAccount(NetworkHost.Attr(pr, "account"))
                        Dim type As String = If(a Is Nothing, "", If(NetworkHost.IsGroup(a), "Group", "User"))
                        s.Add("tbluser", "DomainName", p.Key, "ServerName", HostName(p.Value), "UserName", NetworkHost.Attr(pr, "account"), "Type", type, "Privilege", rights(NetworkHost.Attr(pr, "name")), "ReportID", ReportID)
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Report301: users logged on (tblLoggedOnUsers).</summary>
        Public Sub GetLoggedOnUsers(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each p In Sources(varSources, blnDomain)
                    For Each u As XElement In p.Value.Elements("LoggedOnUser")
                        s.Add("tblLoggedOnUsers", "DomainName", p.Key, "ServerName", HostName(p.Value), "UserName", NetworkHost.Attr(u, "name"))
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Report318: privileges and the accounts holding them (tblPrivileges).</summary>
        Public Sub GetPrivileges(ByVal varSources As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each p In Sources(varSources, blnDomain)
                    For Each pr As XElement In p.Value.Elements("Privilege")
                        s.Add("tblPrivileges", "DomainName", p.Key, "ServerName", HostName(p.Value), "Privilege", NetworkHost.Attr(pr, "name"), "AccountName", NetworkHost.Attr(pr, "account"))
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Report114: members of the named groups (tbluser; "No members found" for an empty group).</summary>
        Public Sub GetGroupMembers(ByVal varSources As Object, ByVal varGroups As Object, ByVal varTypes As Object, ByVal blnDomain As Boolean)
            Using s As RowSink = Sink()
                For Each src In AccountSources(varSources, blnDomain)
                    For Each groupName As String In Items(varGroups)
                        Dim g As XElement = src.Item3.FirstOrDefault(Function(x) NetworkHost.IsGroup(x) AndAlso String.Equals(NetworkHost.Attr(x, "name"), groupName, StringComparison.OrdinalIgnoreCase))
                        If g Is Nothing Then Continue For
                        Dim members As List(Of XElement) = NetworkHost.Members(g)
                        If members.Count = 0 Then
                            s.Add("tbluser", "DomainName", src.Item1, "ServerName", src.Item2, "GroupName", groupName, "UserName", "No members found", "Type", NTFSSecurityAuditorSupport.ARKInfo.AccountType(g, blnDomain), "ReportID", ReportID)
                        End If
                        For Each m As XElement In members
                            Dim type As String = If(NetworkHost.IsGroup(m), NTFSSecurityAuditorSupport.ARKInfo.AccountType(m, True), UserType(m))
                            s.Add("tbluser", "DomainName", src.Item1, "ServerName", src.Item2, "GroupName", groupName, "UserName", NetworkHost.FullAccountName(m), "Type", type, "ReportID", ReportID)
                        Next
                    Next
                Next
            End Using
        End Sub

    End Class

End Namespace
