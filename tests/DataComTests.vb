' Tests of part 003 (NTFSAuditorDataCom), through 005's Reports as the program calls it: the folder
' permission report (effective rights), a permission and an audit (SACL) Power Search finding, and an
' unreachable share.
' The audited network is a small network file made for each test (the network stand-in reads it).
Imports NTFSAuditorCommon
Imports NTFSAuditorManager

''' <summary>
''' xUnit makes a new instance of the class for each test, so every test gets its own temporary
''' tree, network file and handler; Dispose undoes the environment change and removes the tree.
''' </summary>
Public Class DataComTests
    Implements IDisposable

    ''' <summary>
    ''' The domain SID given in the network file plus a final relative number; the same text goes
    ''' into the SDDL, so the rules resolve to CORP\alice.
    ''' </summary>
    Private Const AliceSid As String = "S-1-5-21-7-8-9-1104"
    ''' <summary>
    ''' A new GUID per instance keeps each test's files apart from those of any other test or
    ''' earlier run.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "p003tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly data As String = Path.Combine(root, "data")
    ''' <summary>
    ''' Named to match the folder attribute of the Share element written in the constructor; its
    ''' Reports subfolder is created there too.
    ''' </summary>
    Private ReadOnly share As String = Path.Combine(root, "share")
    ''' <summary>
    ''' One handler serves every collection in a test; Collect sets its tab before each run.
    ''' </summary>
    Private ReadOnly handler As New DataHandler()
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this holds the value from before the
    ''' constructor overwrites the variable, and Dispose puts it back.
    ''' </summary>
    Private ReadOnly previousNetworkFile As String = Environment.GetEnvironmentVariable("SECURITY_NETWORK_FILE")

    Public Sub New()
        Directory.CreateDirectory(data)
        Directory.CreateDirectory(Path.Combine(share, "Reports"))
        ' alice: explicit allow Modify, explicit deny Delete, audited (success and failure, Full Control);
        ' Authenticated Users: inherited Change Permissions.
        File.WriteAllText(Path.Combine(root, "net.xml"),
            "<Network><Domain name=""CORP"" sid=""S-1-5-21-7-8-9"" controller=""DC9"">" &
            "<Account type=""User"" name=""alice"" sid=""" & AliceSid & """ />" &
            "<Computer name=""FS9"" role=""Member""><Share name=""Data"" path=""D:\Data"" folder=""share"">" &
            "<Security path="""" sddl=""O:BAG:SYD:AI(A;OICI;0x1301bf;;;" & AliceSid & ")(D;OICI;SD;;;" & AliceSid & ")(A;OICIID;WD;;;AU)S:(AU;OICISAFA;FA;;;" & AliceSid & ")"" />" &
            "</Share></Computer></Domain></Network>")
        ' Must be set before any collection, because the network is found through this variable.
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", Path.Combine(root, "net.xml"))
        ' A shared setting, so every later call in the process also sees the MDB back end.
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        ' The handler's stores land in the data folder, the same folder Rows reads from.
        handler.GStr_Path = data & Path.DirectorySeparatorChar
        handler.GGrid = New System.Windows.Forms.DataGridView()
        ' Both stores must exist before a test queries them or inserts into tblAccountsList ahead
        ' of its collection.
        handler.CheckDb("Reports")
        handler.CheckDb("Power Search")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restored before the tree is deleted; Delete with True removes the folders and files
        ' under root as well.
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", previousNetworkFile)
        Directory.Delete(root, True)
    End Sub

    ''' <summary>
    ''' Only maps a store file name into the data folder; each returned string stands for one result
    ''' row.
    ''' </summary>
    Private Function Rows(ByVal store As String, ByVal sql As String) As List(Of String)
        Return Query(Path.Combine(data, store), sql)
    End Function

    ''' <summary>
    ''' Runs one report as the program does: the tab name is "Reports-" plus the id, and every
    ''' caller ends the folder array with an empty string.
    ''' </summary>
    Private Sub Collect(ByVal reportId As String, ByVal folders As Object(), Optional ByVal reports As Reports = Nothing)
        ' Without a prepared search object a fresh Reports is used, so IsSearchReport keeps its
        ' default and a plain report is collected.
        If reports Is Nothing Then reports = New Reports()
        handler.GStr_Tab = "Reports-" & reportId
        reports.GObj_DataHandler = handler
        ' The skipped optional arguments keep their defaults; the last argument passes the
        ' object's own IsSearchReport flag back to it.
        reports.Collect(reportId, 0, True, , , , folders, , , reports.IsSearchReport)
    End Sub

    <Fact>
    Public Sub FolderPermissionReport_EffectiveRights_AllowPlusGroupInheritedMinusDeny()
        ' Report214 is the folder permission report whose effective rights table is read below.
        Collect("Report214", {"\\FS9\Data", ""})

        ' Alice's effective rights combine her own allow rule, the inherited rule of Authenticated
        ' Users (a group she falls under) and her own deny rule.
        Dim rights = Rows("ARKBR.ark", "SELECT [Effective Permissions] FROM [tblFolders-User-EffectivePermissionsSecurity] WHERE [User/Group Name] = 'CORP\alice'")
        ' Granted by her explicit allow entry.
        Assert.Contains("Create Files / Write Data", rights)
        ' Present only through the inherited group entry, which shows group rights are added in.
        Assert.Contains("Change Permissions", rights)
        ' The explicit deny entry removes Delete even though the allow entry grants it.
        Assert.DoesNotContain("Delete", rights)
        ' No entry grants it, so it must not show up as a side effect of the combination.
        Assert.DoesNotContain("Take Ownership", rights)
    End Sub

    <Fact>
    Public Sub FolderPermissionReport_UnreachableShare_NoRows_AndTheNextShareIsStillCollected()
        ' The unreachable host comes first, so the test shows a failure on one share does not stop
        ' the shares after it.
        Collect("Report214", {"\\NOHOST\Data", "\\FS9\Data", ""})

        ' DISTINCT gives one row per host that got any rows.
        Dim hosts = Rows("ARKBR.ark", "SELECT DISTINCT [Host Name] FROM [tblFolders-User-EffectivePermissionsSecurity]")
        Assert.DoesNotContain("NOHOST", hosts)
        Assert.Contains("FS9", hosts)
        ' The per-user summary table must hold no rows for the failed host either.
        Assert.Empty(Rows("ARKBR.ark", "SELECT [Host Name] FROM [tblFolders-Users-EffectivePermissions] WHERE [Host Name] = 'NOHOST'"))
    End Sub

    <Fact>
    Public Sub PermissionPowerSearch_FindsTheAccountHoldingTheSearchedRight()
        Dim search As New Reports()
        ' The flag makes Collect pass True as its last argument, so the search path runs.
        search.IsSearchReport = True
        search.ReportName = "Who can modify"
        search.SelectedAceTypes = New List(Of String) From {"Allow"}
        ' The search asks for holders of an allowed Modify right; the other two lists are set
        ' empty rather than left as Nothing.
        search.BasicPermissions = New List(Of String) From {"Modify"}
        search.CommonPermissions = New List(Of String)
        search.AdvancedPermissions = New List(Of String)
        ' Report255 is the permission search; its findings are read from PowerSearch.dat, not
        ' ARKBR.ark.
        Collect("Report255", {"\\FS9\Data", ""}, search)

        Dim found = Rows("PowerSearch.dat", "SELECT [User/Group Name] FROM [tblFolders-PowerSearch-Security]")
        Assert.Contains("CORP\alice", found)
    End Sub

    <Fact>
    Public Sub PermissionPowerSearch_ForAWellKnownAccount_FindsItsEntry()
        ' Rows is used here to run an INSERT and its result is discarded; the TaskName matches the
        ' search's ReportName below, which ties this account row to that search.
        Rows("PowerSearch.dat", "INSERT INTO tblAccountsList (TaskName, ReportID, ServerName, [Account Name]) VALUES ('Authenticated', 'Report255', 'FS9', 'NT AUTHORITY\Authenticated Users')")
        Dim search As New Reports()
        search.IsSearchReport = True
        search.ReportName = "Authenticated"
        search.SelectedAceTypes = New List(Of String) From {"Allow"}
        ' No permission is chosen, so the finding rests on the listed account alone.
        search.BasicPermissions = New List(Of String)
        search.CommonPermissions = New List(Of String)
        search.AdvancedPermissions = New List(Of String)
        Collect("Report255", {"\\FS9\Data", ""}, search)

        Dim found = Rows("PowerSearch.dat", "SELECT [User/Group Name] FROM [tblFolders-PowerSearch-Security]")
        ' The inherited AU entry is reported under the account's well-known name.
        Assert.Contains("NT AUTHORITY\Authenticated Users", found)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub AuditPowerSearch_OverAllAccounts_FindsTheAuditedAccountOnTheShare(ByVal includeFiles As Boolean)
        Dim search As New Reports()
        search.IsSearchReport = True
        ' Together with IsSearchReport this selects the audit (SACL) search rather than the
        ' permission search.
        search.IsAuditReport = True
        search.ReportName = "Audited access"
        search.AuditReportInfoSelection = New AuditInfoSelection() With {.IsAll = True, .IsSuccess = True, .IsFailure = True, .IncludeFiles = includeFiles,
            .Permissions = New List(Of String) From {"Full Control"},
            .ShareWrapper = New List(Of ShareFolderWrapper) From {New ShareFolderWrapper() With {.ShareName = "\\FS9\Data", .DomainName = "CORP"}}}
        ' Report256 is the audit search; the share wrapper above names the same UNC path and its
        ' domain.
        Collect("Report256", {"\\FS9\Data", ""}, search)

        ' SecShareName holds the share name without its host, so "Data" matches \\FS9\Data.
        Dim audited = Rows("PowerSearch.dat", "SELECT [User/Group Name] FROM [tblFolders-AuditPowerSearch-Security] WHERE [SecShareName] = 'Data'")
        Assert.Contains("CORP\alice", audited)
    End Sub

    ' With group membership on, a rule whose SID does not resolve follows dave's: its row has no "Member of" of its own.
    <Fact>
    Public Sub FolderPermissionReport_WithMembership_AnUnresolvedAccountGetsNoMembershipOfTheRuleBefore()
        ' Overwrites the file at the path the environment variable already names, so this test's
        ' collection reads this network instead. Dave is a local user in the local Administrators
        ' group, and the second rule's SID (ending 4242) has no Account element, so it cannot be
        ' resolved.
        File.WriteAllText(Path.Combine(root, "net.xml"),
            "<Network><Domain name=""CORP"" sid=""S-1-5-21-7-8-9"" controller=""DC9""><Computer name=""FS9"" role=""Member"" sid=""S-1-5-21-6-6-6"">" &
            "<Account type=""User"" name=""dave"" sid=""S-1-5-21-6-6-6-1001"" /><Account type=""Local Group"" name=""Administrators"" sid=""S-1-5-32-544""><Member>dave</Member></Account>" &
            "<Share name=""Data"" path=""D:\Data"" folder=""share""><Security path="""" sddl=""O:BAG:SYD:(A;OICI;FA;;;S-1-5-21-6-6-6-1001)(A;OICI;FA;;;S-1-5-21-6-6-6-4242)"" />" &
            "</Share></Computer></Domain></Network>")
        ' Report-level options for Report211: membership on, identical-permission hiding and SIDs
        ' off.
        Query(Path.Combine(data, "ARKBR.ark"), "INSERT INTO tblFolderPermReportLevelOptions (ReportID, [Hide Identical Permissions], [Include Membership], [Include SID]) VALUES ('Report211', 'No', 'Y', 'No')")
        handler.GStr_Resource = "Reports"
        Collect("Report211", {"\\FS9\Data", ""})

        ' The || operator joins each user to its groups in one string, such as
        ' "FS9\dave=Administrators"; an empty Member of leaves nothing after the "=".
        Dim memberOf = Rows("ARKBR.ark", "SELECT [User Name] || '=' || [Member of] FROM [tblFolders-UserGroups-FolderSecurity] WHERE [SecFolderName] = 'Data'")
        ' Assert.Equal on arrays compares order too: dave's row, then the unresolved rule's row
        ' with no groups; Trim drops any padding around the stored values.
        Assert.Equal({"FS9\dave=Administrators", "Unknown Account="}, memberOf.Select(Function(r) r.Trim()).ToArray())
    End Sub

    ' An audit search for a chosen well-known account lists its audit entry.
    <Fact>
    Public Sub AuditPowerSearch_ForAChosenWellKnownAccount_FindsItsEntry()
        Dim net As String = Path.Combine(root, "net.xml")
        ' Puts a second audit entry for WD, the SDDL alias for Everyone, at the front of the SACL
        ' and keeps alice's entry after it.
        File.WriteAllText(net, File.ReadAllText(net).Replace("S:(", "S:(AU;OICISAFA;FA;;;WD)("))
        ' TaskName equals the search's ReportName, which picks this account for the search; unlike
        ' the permission search's row, no ReportID is given.
        Query(Path.Combine(data, "PowerSearch.dat"), "INSERT INTO tblAccountsList (TaskName, ServerName, [Account Name]) VALUES ('Audited access', 'FS9', 'Everyone')")
        Dim search As New Reports()
        search.IsSearchReport = True
        search.IsAuditReport = True
        search.ReportName = "Audited access"
        search.AuditReportInfoSelection = New AuditInfoSelection() With {.IsAll = True, .IsSuccess = True, .IsFailure = True,
            .Permissions = New List(Of String) From {"Full Control"},
            .ShareWrapper = New List(Of ShareFolderWrapper) From {New ShareFolderWrapper() With {.ShareName = "\\FS9\Data", .DomainName = "CORP"}}}
        Collect("Report256", {"\\FS9\Data", ""}, search)

        Dim audited = Rows("PowerSearch.dat", "SELECT [User/Group Name] FROM [tblFolders-AuditPowerSearch-Security]")
        Assert.Contains("Everyone", audited)
    End Sub

    ' An inherit-only entry (Windows' "Subfolders and files only") does not apply to the folder itself.
    <Fact>
    Public Sub ApplyTo_InheritOnlyEntry_IsSubfoldersAndFilesOnly()
        ' InheritOnly propagation with both inheritance flags set: the entry passes to subfolders
        ' and files but not to the folder that holds it.
        Dim rule As New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(AliceSid), System.Security.AccessControl.FileSystemRights.Modify,
            System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
            System.Security.AccessControl.PropagationFlags.InheritOnly, System.Security.AccessControl.AccessControlType.Allow)
        Dim appliesTo As String = Nothing
        ' The description comes back through the second, by-reference argument; the instance is
        ' only used for this call.
        Call New NTFSAuditorDataCom.BuiltinReports().GetObjectNameToWhichACLApplies(rule, appliesTo)
        ' Trim is used because only the words are checked, not any padding around them.
        Assert.Equal("subfolders and files only", appliesTo.Trim())
    End Sub

End Class
