' Stand-in for the product's COM server NTFSSecurityAuditorSupport.ARKInfo:
' it collects domains, computers, shares, folders, files and accounts. Here every answer comes from
' the network stand-in (NetworkHost, the XML file) and is written as rows to the store the caller
' names (IsMDB) or into the recordsets the caller hands over (SQL Server).
Imports System.IO
Imports System.Security.AccessControl
Imports WindowsNetwork

Namespace NTFSSecurityAuditorSupport

    <System.Runtime.InteropServices.ProgId("NTFSSecurityAuditorSupport.ARKInfo")>
    Public Class ARKInfo

        Public Property IsMDB As Boolean = True
        Public Property ErrorLogFileName As String = ""
        Public Property bstrInteractive As String = ""
        Public Property WindowHWND As Integer
        Public Property rsSQLConnct As Object
        Public Property rsSQLConSec As Object
        Public Property rsShareothers As Object
        Public Property rsStatus As Object
        Public Property rsErrorInfo As Object
        Public Property rsEnumeration As Object

        Private _dcName As String = ""

        ''' <summary>Names the domain controller later calls ask (BuiltinReports.AceComparisonAndPaths).</summary>
        Public Sub Conn(ByVal dcName As String)
            _dcName = dcName
        End Sub

        Private Function Sink(ByVal dbFile As String, ByVal ParamArray tables() As String) As RowSink
            Dim s As New RowSink(IsMDB, dbFile)
            Dim sets() As Object = {rsSQLConnct, rsSQLConSec, rsShareothers}
            For i As Integer = 0 To Math.Min(tables.Length, sets.Length) - 1
                s.MapRecordset(tables(i), sets(i))
            Next
            s.MapRecordset("tblStatus", rsStatus)
            s.MapRecordset("tblError", rsErrorInfo)
            Return s
        End Function

        ''' <summary>The NetBIOS names of the network's domains into tblDomains.</summary>
        Public Function GetDomainList(ByVal strDatabase As String) As Boolean
            Try
                Using s As RowSink = Sink(strDatabase, "tblDomains")
                    For Each d As XElement In NetworkHost.Domains()
                        s.Add("tblDomains", "Domain Name", NetworkHost.Attr(d, "name"))
                    Next
                End Using
                Return True
            Catch ex As Exception
                LogError(ErrorLogFileName, Err.Number, ex.Message, "ARKInfo.GetDomainList")
                Return False
            End Try
        End Function

        ''' <summary>The computers of a domain into tblServers (DC for its controllers).</summary>
        Public Function GetComputersInDomain(ByVal strDomain As String, ByVal strDatabase As String, Optional ByVal lngServerType As Integer = 0) As Boolean
            Return WriteComputers(strDomain, strDatabase, "tblServers")
        End Function

        ''' <summary>As GetComputersInDomain, into the report store's tblServers1.</summary>
        Public Function GetComputersInDomainx(ByVal strDomain As String, ByVal strDatabase As String) As Boolean
            Return WriteComputers(strDomain, strDatabase, "tblServers1")
        End Function

        Private Function WriteComputers(ByVal domain As String, ByVal db As String, ByVal table As String) As Boolean
            Try
                Dim list As List(Of XElement) = NetworkHost.Computers(domain)
                If list.Count = 0 Then
                    LogError(ErrorLogFileName, 6118, "The list of servers for this workgroup is not currently available: " & domain, "ARKInfo.GetComputersInDomain")
                    Return False
                End If
                Using s As RowSink = Sink(db, table)
                    For Each c As XElement In list
                        s.Add(table, "Domain Name", NetworkHost.Attr(NetworkHost.DomainOf(c), "name"), "Host Name", NetworkHost.Attr(c, "name"), "Server Type", NetworkHost.ServerType(c))
                    Next
                End Using
                Return True
            Catch ex As Exception
                LogError(ErrorLogFileName, Err.Number, ex.Message, "ARKInfo.GetComputersInDomain")
                Return False
            End Try
        End Function

        ''' <summary>The shares of a computer into tblShares ([Host Name] "\\HOST", [Shares Name], [Shares Path]).</summary>
        Public Function GetSharesInComputer(ByVal strComputer As String, ByVal strDomain As String, ByVal strUserName As String, ByVal strDatabase As String) As Boolean
            Dim host As String = NetworkHost.BareName(strComputer)
            Using s As RowSink = Sink(strDatabase, "tblShares")
                If NetworkHost.FindComputer(host) Is Nothing Then
                    WriteError(s, "\\" & host, "Shares", 53, host, "The network path was not found.")
                    Return False
                End If
                For Each sh As XElement In NetworkHost.Shares(host)
                    If (NetworkHost.ShareTypeCode(sh) And &HFF) = 0 Then
                        s.Add("tblShares", "Host Name", "\\" & host, "Shares Name", NetworkHost.Attr(sh, "name"), "Shares Path", NetworkHost.ShareWindowsPath(sh))
                    End If
                Next
            End Using
            Return True
        End Function

        ''' <summary>NetBIOS computer and domain name of a computer the network holds; 53 (network path not found) otherwise.</summary>
        Public Function GetNETBIOSName(ByVal strComputerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnShowConnectAsDlg As Boolean, ByRef strNetbiosComputerName As String, ByRef strNetbiosDomainName As String, ByRef strErrorMessage As String) As Integer
            Dim c As XElement = NetworkHost.FindComputer(strComputerName)
            If c Is Nothing Then
                strErrorMessage = "The network path was not found."
                Return 53
            End If
            strNetbiosComputerName = NetworkHost.Attr(c, "name").ToUpperInvariant()
            strNetbiosDomainName = NetworkHost.Attr(NetworkHost.DomainOf(c), "name").ToUpperInvariant()
            Return 0
        End Function

        ''' <summary>Operating system of a computer (this machine's when the network does not hold it).</summary>
        Public Function GetOs(ByVal strServerName As String) As String
            Dim c As XElement = NetworkHost.FindComputer(strServerName)
            If c Is Nothing Then Return Environment.OSVersion.VersionString
            Return NetworkHost.Attr(c, "os")
        End Function

        ''' <summary>
        ''' Accounts ("Enumeration-UserGroups": tblAllAccounts) or shares ("Enumeration-Shares": tblShares)
        ''' of a computer into the enumeration store, then its status row.
        ''' </summary>
        Public Function EnumerateObjectsEx(ByVal strServer As String, ByVal strKey As String, ByVal strDatabase As String, ByVal strUserName As String, ByVal strPassword As String) As Boolean
            Dim host As String = NetworkHost.BareName(strServer)
            Dim c As XElement = NetworkHost.FindComputer(host)
            Dim table As String = If(strKey.EndsWith("Shares", StringComparison.OrdinalIgnoreCase), "tblShares", "tblAllAccounts")
            Using s As RowSink = Sink(strDatabase, table)
                If c Is Nothing Then
                    WriteError(s, "\\" & host, strKey, 53, host, "The network path was not found.")
                    Return False
                End If
                Dim domain As String = NetworkHost.Attr(NetworkHost.DomainOf(c), "name")
                If table = "tblShares" Then
                    ' The shared folders (disk shares), each with its UNC path in [Share Path]: the pickers and
                    ' folder lists name the share by it and scan it as a folder.
                    For Each sh As XElement In NetworkHost.Shares(host).Where(Function(x) (NetworkHost.ShareTypeCode(x) And &HFF) = 0)
                        s.Add(table, "DomainName", domain, "ServerName", "\\" & host, "Share Name", NetworkHost.Attr(sh, "name"), "Share Path", "\\" & host & "\" & NetworkHost.Attr(sh, "name"))
                    Next
                Else
                    ' A domain controller holds the domain's accounts, any other computer its own.
                    Dim holder As String = If(NetworkHost.ServerType(c) = "DC", domain, host)
                    For Each a As XElement In NetworkHost.Accounts(holder)
                        s.Add(table, "DomainName", domain, "ServerName", "\\" & host, "Account Name", NetworkHost.FullAccountName(a), "Account Type", AccountType(a, holder = domain), "Account SID", NetworkHost.Attr(a, "sid"))
                    Next
                End If
                WriteStatus(s, "\\" & host, strKey)
            End Using
            Return True
        End Function

        Friend Shared Function AccountType(ByVal a As XElement, ByVal inDomain As Boolean) As String
            Dim t As String = NetworkHost.Attr(a, "type")
            If Not NetworkHost.IsGroup(a) Then Return "User"
            If t.IndexOf("local", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "Local Group"
            If t.IndexOf("global", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "Global Group"
            Return If(inDomain, "Global Group", "Local Group")
        End Function

        ''' <summary>Computers a domain collection covers: all, the summary hosts list (1) or a scan profile's list (2).</summary>
        Private Function ScanHosts(ByVal domain As String, ByVal db As String, ByVal scanOption As Integer, ByVal profileName As String) As List(Of XElement)
            Dim all As List(Of XElement) = NetworkHost.Computers(domain)
            If scanOption <= 0 Then Return all
            Dim names As New List(Of String)
            If Not IsMDB AndAlso rsEnumeration IsNot Nothing Then
                Do While Not rsEnumeration.EOF
                    names.Add(CStr(rsEnumeration.Fields("Host Name").Value))
                    rsEnumeration.MoveNext()
                Loop
            Else
                Dim sql As String = If(scanOption = 1, "SELECT [Host Name] FROM [tblDomainSummaryHostsList] WHERE [Domain Name]=@d", "SELECT [Host Name] FROM [tblProfileComputerList] WHERE [Domain Name]=@d AND [Profile Name]=@p")
                Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & NetworkStore.ResolvePath(db))
                    cn.Open()
                    Using cmd As New Mono.Data.Sqlite.SqliteCommand(sql, cn)
                        cmd.Parameters.AddWithValue("@d", domain)
                        cmd.Parameters.AddWithValue("@p", profileName)
                        Try
                            Using r = cmd.ExecuteReader()
                                While r.Read()
                                    names.Add(NetworkHost.BareName(Convert.ToString(r(0))))
                                End While
                            End Using
                        Catch ex As Mono.Data.Sqlite.SqliteException
                            LogError(ErrorLogFileName, 0, ex.Message, "ARKInfo.GetDomainDetails")
                        End Try
                    End Using
                End Using
            End If
            Return all.Where(Function(c) names.Contains(NetworkHost.Attr(c, "name"), StringComparer.OrdinalIgnoreCase)).ToList()
        End Function

        ''' <summary>
        ''' A domain's details by collection key: "Shares" (tblDisk, tblDiskSecurity, tblOther of every
        ''' computer), "Summary" (tblDomainSummary), "Trust" (tblTrust), "Applications"
        ''' (tblApplicationSummary); then the status row with the domain as source.
        ''' </summary>
        Public Function GetDomainDetails(ByVal strDomain As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strKey As String, ByVal strDatabase As String, Optional ByVal intScanOption As Integer = 0, Optional ByVal strProfileName As String = "") As Boolean
            Dim d As XElement = NetworkHost.FindDomain(strDomain)
            Dim hosts As List(Of XElement) = ScanHosts(strDomain, strDatabase, intScanOption, strProfileName)
            Using s As RowSink = Sink(strDatabase, "tblDisk", "tblDiskSecurity", "tblOther")
                If d Is Nothing Then
                    WriteError(s, strDomain, strKey, 1355, strDomain, "The specified domain either does not exist or could not be contacted.")
                    Return False
                End If
                Select Case strKey
                    Case "Shares"
                        For Each c As XElement In hosts
                            WriteShares(s, c, strDomain)
                        Next
                    Case "Summary"
                        For Each c As XElement In hosts
                            Dim attribute As String = If(NetworkHost.ServerType(c) = "DC", "Domain Controller", NetworkHost.Attr(c, "os"))
                            s.Add("tblDomainSummary", "Domain Name", strDomain, "Host Name", NetworkHost.Attr(c, "name"), "Attribute", attribute)
                        Next
                    Case "Trust"
                        For Each t As XElement In d.Elements("Trust")
                            Dim dir As String = NetworkHost.Attr(t, "direction").ToLowerInvariant()
                            s.Add("tblTrust", "Domain Name", strDomain, "Domain Names", NetworkHost.Attr(t, "domain"), "Trusted", If(dir <> "inbound", "Yes", "No"), "Trusting", If(dir <> "outbound", "Yes", "No"))
                        Next
                    Case "Applications"
                        For Each c As XElement In hosts
                            For Each a As XElement In c.Elements("Application")
                                s.Add("tblApplicationSummary", "Domain Name", strDomain, "Host Name", NetworkHost.Attr(c, "name"), "Application Name", NetworkHost.Attr(a, "name"), "Version", NetworkHost.Attr(a, "version"), "Path", NetworkHost.Attr(a, "path"), "Installed Date", NetworkHost.Attr(a, "installed"), "Publisher", NetworkHost.Attr(a, "publisher"), "Readme", NetworkHost.Attr(a, "readme"), "Size (KB)", NetworkHost.Attr(a, "size"))
                            Next
                        Next
                End Select
                WriteStatus(s, strDomain, strKey)
            End Using
            Return True
        End Function

        ''' <summary>Disk shares (tblDisk), their share permissions (tblDiskSecurity) and the other shares (tblOther) of a computer.</summary>
        Private Sub WriteShares(ByVal s As RowSink, ByVal c As XElement, ByVal domain As String)
            Dim host As String = "\\" & NetworkHost.Attr(c, "name")
            For Each sh As XElement In c.Elements("Share")
                Dim name As String = NetworkHost.Attr(sh, "name")
                Dim maxUses As String = If(NetworkHost.Attr(sh, "maxUses") = "", "Unlimited", NetworkHost.Attr(sh, "maxUses"))
                If (NetworkHost.ShareTypeCode(sh) And &HFF) = 0 Then
                    s.Add("tblDisk", "Domain Name", domain, "Host Name", host, "Share Name", name, "Share Type", NetworkHost.ShareTypeText(sh), "Comment", NetworkHost.Attr(sh, "remark"), "Provider", "Microsoft Windows Network", "Path", NetworkHost.ShareWindowsPath(sh), "Current Uses", NetworkHost.Attr(sh, "currentUses"), "Maximum Uses", maxUses)
                    For Each row As String() In SharePermissionRows(sh)
                        s.Add("tblDiskSecurity", "Domain Name", domain, "Server Name", host, "Host Name", host, "SecShareName", name, "User Name", row(0), "Security", row(1))
                    Next
                Else
                    s.Add("tblOther", "Domain Name", domain, "Host Name", host, "Resource Name", name, "Source Type", NetworkHost.ShareTypeText(sh), "Maximum Uses", maxUses, "Path", NetworkHost.ShareWindowsPath(sh))
                End If
            Next
        End Sub

        ''' <summary>Share permissions (the share's sddl): account and "Full Control", "Change" or "Read" (Deny prefixed).</summary>
        Friend Shared Function SharePermissionRows(ByVal share As XElement) As List(Of String())
            Dim rows As New List(Of String())
            Dim sddl As String = NetworkHost.Attr(share, "sddl")
            If sddl = "" Then sddl = "D:(A;;0x1f01ff;;;WD)"
            Dim sd As New RawSecurityDescriptor(sddl)
            If sd.DiscretionaryAcl Is Nothing Then Return rows
            For Each ace As GenericAce In sd.DiscretionaryAcl
                Dim qa As QualifiedAce = TryCast(ace, QualifiedAce)
                If qa Is Nothing Then Continue For
                Dim text As String
                If (qa.AccessMask And &H1F01FF) = &H1F01FF OrElse (qa.AccessMask And &H10000000) <> 0 Then
                    text = "Full Control"
                ElseIf (qa.AccessMask And &H1301BF) = &H1301BF Then
                    text = "Change"
                Else
                    text = "Read"
                End If
                If qa.AceQualifier = AceQualifier.AccessDenied Then text = "Deny " & text
                rows.Add(New String() {NetworkHost.SidDisplayName(qa.SecurityIdentifier.Value), text, qa.SecurityIdentifier.Value})
            Next
            Return rows
        End Function

        ''' <summary>
        ''' A computer's resources by collection key: "Resources" (tblDisk, tblDiskSecurity, tblOther),
        ''' "Printers" (tblPrinter), "Scheduled Tasks" (tblScheduledTasks), "Current Sessions"
        ''' (tblCurrent), "Open Files" (tblOpenFiles); then the status row "\\HOST".
        ''' </summary>
        Public Function GetResourceDetails(ByVal strHost As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strKey As String, ByVal strDatabase As String) As Boolean
            Dim host As String = NetworkHost.BareName(strHost)
            Dim c As XElement = NetworkHost.FindComputer(host)
            Dim first As String = Choose(strKey, "tblDisk")
            Using s As RowSink = Sink(strDatabase, first, "tblDiskSecurity", "tblOther")
                If c Is Nothing Then
                    WriteError(s, "\\" & host, strKey, 53, host, "The network path was not found.")
                    WriteStatus(s, "\\" & host, strKey)
                    Return False
                End If
                Dim h As String = "\\" & host
                Select Case strKey
                    Case "Resources"
                        WriteShares(s, c, NetworkHost.Attr(NetworkHost.DomainOf(c), "name"))
                    Case "Printers"
                        For Each p As XElement In c.Elements("Printer")
                            s.Add(first, "Host Name", h, "Printer Name", NetworkHost.Attr(p, "name"), "Port Name", NetworkHost.Attr(p, "port"), "Driver Name", NetworkHost.Attr(p, "driver"), "Comment", NetworkHost.Attr(p, "comment"), "Share Name", NetworkHost.Attr(p, "share"), "Location", NetworkHost.Attr(p, "location"))
                        Next
                    Case "Scheduled Tasks"
                        For Each t As XElement In c.Elements("Task")
                            s.Add(first, "Host Name", h, "Task Name", NetworkHost.Attr(t, "name"), "Application", NetworkHost.Attr(t, "application"), "Start in", NetworkHost.Attr(t, "startIn"), "Run As", NetworkHost.Attr(t, "runAs"), "Enabled", NetworkHost.Attr(t, "enabled"), "Comments", NetworkHost.Attr(t, "comment"), "Schedule Description", NetworkHost.Attr(t, "schedule"), "Next Run Time", NetworkHost.Attr(t, "nextRun"), "Last Run Time", NetworkHost.Attr(t, "lastRun"), "Status", NetworkHost.Attr(t, "status"), "Last Result", NetworkHost.Attr(t, "lastResult"), "Creator", NetworkHost.Attr(t, "creator"))
                        Next
                    Case "Current Sessions"
                        For Each se As XElement In c.Elements("Session")
                            s.Add(first, "Host Name", h, "Client", NetworkHost.Attr(se, "client"), "User", NetworkHost.Attr(se, "user"), "Opens", Val(NetworkHost.Attr(se, "opens")), "Time", Val(NetworkHost.Attr(se, "time")), "Idle Time", Val(NetworkHost.Attr(se, "idle")))
                        Next
                    Case "Open Files"
                        For Each f As XElement In c.Elements("OpenFile")
                            s.Add(first, "Host Name", h, "Open File", NetworkHost.Attr(f, "path"), "Accessed By", NetworkHost.Attr(f, "user"), "Locks", Val(NetworkHost.Attr(f, "locks")), "Read", NetworkHost.Attr(f, "read"), "Write", NetworkHost.Attr(f, "write"), "Create", NetworkHost.Attr(f, "create"))
                        Next
                End Select
                WriteStatus(s, h, strKey)
            End Using
            Return True
        End Function

        Private Shared Function Choose(ByVal key As String, ByVal fallback As String) As String
            Select Case key
                Case "Printers" : Return "tblPrinter"
                Case "Scheduled Tasks" : Return "tblScheduledTasks"
                Case "Current Sessions" : Return "tblCurrent"
                Case "Open Files" : Return "tblOpenFiles"
                Case Else : Return fallback
            End Select
        End Function

        ''' <summary>Pairs "name|path|name|path" of ListOfShares into (share name, Windows path).</summary>
        Private Shared Function SharePairs(ByVal listOfShares As String) As List(Of String())
            Dim result As New List(Of String())
            Dim p() As String = If(listOfShares, "").Split("|"c)
            For i As Integer = 0 To p.Length - 2 Step 2
                result.Add(New String() {p(i), p(i + 1)})
            Next
            Return result
        End Function

        ''' <summary>
        ''' Folders of the listed shares (tblFolders) and, unless ListOption is "Contents", their
        ''' permissions (tblFolderSecurity); sub-folders when Enumerate, down to SubFolderLevel (0 = all);
        ''' HideIdenticalPermissions leaves out folders with no descriptor of their own.
        ''' </summary>
        Public Function GetFolderDetails(ByVal strHost As String, ByVal strKey As String, ByVal strListOfShares As String, ByVal strListOption As String, ByVal intListWhat As Integer, ByVal blnEnumerate As Boolean, ByVal intSubFolderLevel As Integer, ByVal blnHideIdentical As Boolean, ByVal strDatabase As String) As Boolean
            Return WalkShares(strHost, strKey, strListOfShares, strListOption <> "Contents", blnEnumerate, intSubFolderLevel, blnHideIdentical, strDatabase, False)
        End Function

        ''' <summary>Folders and files of the listed shares (tblFiles) with their permissions (tblFileSecurity).</summary>
        Public Function GetFileDetails(ByVal strHost As String, ByVal strKey As String, ByVal strListOfShares As String, ByVal blnEnumerate As Boolean, ByVal intSubFolderLevel As Integer, ByVal blnHideIdentical As Boolean, ByVal strDatabase As String) As Boolean
            Return WalkShares(strHost, strKey, strListOfShares, True, blnEnumerate, intSubFolderLevel, blnHideIdentical, strDatabase, True)
        End Function

        Private Function WalkShares(ByVal strHost As String, ByVal key As String, ByVal listOfShares As String, ByVal withSecurity As Boolean, ByVal enumerate As Boolean, ByVal level As Integer, ByVal hideIdentical As Boolean, ByVal db As String, ByVal files As Boolean) As Boolean
            Dim host As String = NetworkHost.BareName(strHost)
            Dim h As String = "\\" & host
            Dim objTable As String = If(files, "tblFiles", "tblFolders")
            Dim secTable As String = If(files, "tblFileSecurity", "tblFolderSecurity")
            Dim sno As Integer = 0
            Using s As RowSink = Sink(db, objTable, secTable)
                For Each pair As String() In SharePairs(listOfShares)
                    Dim root As String = NetworkHost.LocalPath(pair(1), host)
                    If Not Directory.Exists(root) Then
                        WriteError(s, h, key, 3, pair(1), "The system cannot find the path specified.")
                        Continue For
                    End If
                    Dim visit As Action(Of String, String, Integer) = Nothing
                    visit = Sub(localDir As String, winDir As String, depth As Integer)
                                Dim sddl As String = NetworkHost.GetSddl(winDir, host)
                                If sddl = "" AndAlso withSecurity Then WriteError(s, h, key, 5, winDir, "Access is denied.")
                                Dim own As Boolean = depth = 0 OrElse Not hideIdentical OrElse HasOwnEntry(sddl)
                                Dim name As String = If(depth = 0, pair(0), Path.GetFileName(localDir))
                                If own Then
                                    If files Then
                                        sno += 1
                                        s.Add(objTable, "Host Name", h, "Share Name", pair(0), "Folder/File Name", name, "Folder/File Type", "Folder", "Folder/File Path", winDir, "Owner", OwnerOf(sddl), "SNo", sno)
                                        If withSecurity Then WriteAces(s, secTable, h, pair(0), name, winDir, sddl, True, True)
                                    Else
                                        s.Add(objTable, "Host Name", h, "Share Name", pair(0), "Sub-Folders", name, "Folder Path", winDir, "Owner", OwnerOf(sddl))
                                        If withSecurity Then WriteAces(s, secTable, h, pair(0), name, winDir, sddl, True, False)
                                    End If
                                End If
                                If files Then
                                    For Each f As String In Directory.GetFiles(localDir).OrderBy(Function(x) x)
                                        Dim fWin As String = winDir & "\" & Path.GetFileName(f)
                                        Dim fSddl As String = NetworkHost.GetSddl(fWin, host)
                                        If hideIdentical AndAlso Not HasOwnEntry(fSddl) Then Continue For
                                        s.Add(objTable, "Host Name", h, "Share Name", pair(0), "Folder/File Name", Path.GetFileName(f), "Folder/File Type", "File", "Folder/File Path", winDir, "Owner", OwnerOf(fSddl), "SNo", sno)
                                        WriteAces(s, secTable, h, pair(0), Path.GetFileName(f), winDir, fSddl, False, True)
                                    Next
                                End If
                                If enumerate AndAlso (level = 0 OrElse depth < level) Then
                                    For Each d As String In Directory.GetDirectories(localDir).OrderBy(Function(x) x)
                                        visit(d, winDir & "\" & Path.GetFileName(d), depth + 1)
                                    Next
                                End If
                            End Sub
                    visit(root, pair(1).TrimEnd("\"c), 0)
                Next
                WriteStatus(s, h, key)
            End Using
            Return True
        End Function

        ''' <summary>True when a descriptor holds an ACE that is not inherited.</summary>
        Private Shared Function HasOwnEntry(ByVal sddl As String) As Boolean
            Return AceRows(sddl, True).Any(Function(r) r(2) = "No")
        End Function

        Private Shared Sub WriteAces(ByVal s As RowSink, ByVal table As String, ByVal h As String, ByVal share As String, ByVal name As String, ByVal winPath As String, ByVal sddl As String, ByVal isFolder As Boolean, ByVal files As Boolean)
            For Each row As String() In AceRows(sddl, isFolder)
                If files Then
                    s.Add(table, "Host Name", h, "SecShareName", share, "SecFolder/FileName", name, "SecFolder/FilePath", winPath, "User Name", row(0), "Security", row(1), "Inherited", row(2), "Apply To", row(3))
                Else
                    s.Add(table, "Host Name", h, "SecShareName", share, "SecFolderName", name, "SecFolderPath", winPath, "User Name", row(0), "Security", row(1), "Inherited", row(2), "Apply To", row(3))
                End If
            Next
        End Sub


    End Class

End Namespace
