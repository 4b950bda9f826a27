' Tests of part 004 (NTFSAuditorDomainScanner): computer, user and share scan profiles saved in the
' local stores of the data folder and read back, through the profile forms as the program opens them.
' The computers come from the network stand-in's sample network (CORP: DC01, FS01).
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports NTFSAuditorDomainScanner

''' <summary>
''' Each instance has its own temporary folder for input files and the error log, but profiles are
''' saved in the data folder all tests share, so every profile name carries the unique suffix.
''' </summary>
Public Class DomainScannerTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "p004tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly logFile As String = Path.Combine(folder, "error.log")
    ''' <summary>
    ''' Eight hex characters of a new GUID, enough to tell one instance's profile names from
    ''' another's.
    ''' </summary>
    Private ReadOnly unique As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Read by a field initialiser, so it holds the value from before the constructor changes the
    ''' variable; Dispose restores it.
    ''' </summary>
    Private ReadOnly networkFile As String = Environment.GetEnvironmentVariable("SECURITY_NETWORK_FILE")

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' The data folder, as the program's start makes it.
        Directory.CreateDirectory(mGlob.CurrentPath("Settings", True))
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        ' The sample network in bin/, also when the runner shadow-copies the assemblies.
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", Path.Combine(Path.GetDirectoryName(New Uri(GetType(ScanProfile).Assembly.CodeBase).LocalPath), "Network", "SampleNetwork.xml"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", networkFile)
    End Sub

    ' ScanProfileForm's Import then OK: ImportData reads the file into a HostRegistry, CreateProfileByType saves it.
    Private Function ImportAndSave(ByVal scanner As ScanProfile, ByVal name As String, ByVal ParamArray lines() As String) As Object
        Dim file As String = Path.Combine(folder, name & ".txt")
        System.IO.File.WriteAllLines(file, lines)
        ' Both methods are private instance members, so they are reached through reflection.
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim import As MethodInfo = GetType(ScanProfile).GetMethod("ImportData", flags)
        ' HostRegistry is not public; passing True lets Activator use its non-public constructor.
        Dim registry As Object = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("DomainTreeForms.HostRegistry"), True)
        ' The fourth parameter's enum type is taken from the method's signature and built from the
        ' number 1, so the test never has to name that type.
        Dim fromTextFile As Object = [Enum].ToObject(import.GetParameters()(3).ParameterType, 1)
        ' Arguments: profile name, imported-list type, the registry to fill, the source kind and
        ' the file; the call must return True.
        Assert.True(CBool(import.Invoke(scanner, New Object() {name, ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList, registry, fromTextFile, file})))
        ' Saves a new profile of the same type from the same file and the registry just filled;
        ' the fifth argument is left as Nothing.
        Assert.True(CBool(GetType(ScanProfile).GetMethod("CreateProfileByType", flags).Invoke(scanner, New Object() {name, ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, file, Nothing, registry})))
        Return registry
    End Function

    Private Function NewScanner() As ScanProfile
        Dim scanner As New ScanProfile()
        ' Initialize must succeed with the data folder and this instance's log file before any
        ' other call on the scanner.
        Assert.True(scanner.Initialize(mGlob.CurrentPath("", False), logFile))
        Return scanner
    End Function

    <Fact>
    Public Sub ImportedComputerList_IsSaved_Listed_AndReadBack()
        Dim scanner As ScanProfile = NewScanner()
        Dim name As String = "Imported " & unique
        ImportAndSave(scanner, name, "CORP\DC01", "CORP\FS01")

        Dim profiles As Object = Nothing
        Assert.True(scanner.GetSavedProfiles(profiles))
        ' The saved list comes back as an Object array of strings.
        Assert.Contains(name, CType(profiles, Object()).Cast(Of String)())
        Dim computers As Object = Nothing, count As Object = 0
        ' With a domain given, the list holds bare computer names; compare the call with Nothing
        ' below, which gives names with their domain.
        Assert.True(scanner.GetProfileComputerList(name, "CORP", computers, count))
        Assert.Equal({"DC01", "FS01"}, CType(computers, Object()).Cast(Of String)().OrderBy(Function(c) c).ToArray())
        ' The count comes back through a by-reference Object argument, hence CInt.
        Assert.Equal(2, CInt(count))
    End Sub

    <Fact>
    Public Sub ImportedComputerList_WithABadLine_KeepsOnlyTheGoodEntries()
        Dim scanner As ScanProfile = NewScanner()
        Dim name As String = "Bad line " & unique
        ' FS01 is in CORP, not LAB; a line without "domain\" is not an entry at all.
        Dim registry As Object = ImportAndSave(scanner, name, "CORP\DC01", "LAB\FS01", "just-a-name")

        ' Read late bound from the registry: the two lines with a domain part count as items,
        ' LAB\FS01 is the one error, and the bare name is not counted at all.
        Assert.Equal(2, CInt(registry.TotalItemsCount))
        Assert.Equal(1, CInt(registry.ErrorItemsCount))
        Dim computers As Object = Nothing, count As Object = 0
        ' Nothing for the domain gives domain-qualified names; only CORP\DC01 survives the import.
        Assert.True(scanner.GetProfileComputerList(name, Nothing, computers, count))
        Assert.Equal({"CORP\DC01"}, CType(computers, Object()).Cast(Of String)().ToArray())
    End Sub
    ' Acts on the first shown form that fits, from a timer, while the program's modal dialog waits.
    Private Shared Sub WhenShown(ByVal fits As Func(Of Form, Boolean), ByVal action As Action(Of Form))
        ' A Windows Forms timer, so it ticks on the UI thread while the program's modal loop pumps
        ' messages.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o.Visible AndAlso fits(o))
                                   If f IsNot Nothing Then
                                       ' Stopped before the action runs, since the action may open
                                       ' modal dialogs whose loops would otherwise let the timer
                                       ' fire again.
                                       timer.Stop()
                                       action(f)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal owner As Control, ByVal name As String) As T
        ' Searches child controls at any depth and takes the first match; with no match, indexing
        ' the empty array throws.
        Return CType(owner.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub CloseMessageBox()
        ' Only arms a watcher; it must be called before the step that shows the box, since that
        ' step may not return while the box is open.
        WhenShown(Function(f) f.GetType().Name = "MessageBoxForm", Sub(f) f.Close())
    End Sub

    <Fact>
    Public Sub UserProfile_IsSaved_AndReadBack()
        ' AppPath is the data folder, so the profile store is the one the program uses.
        Dim profiles As New UserProfile With {.AppPath = mGlob.CurrentPath("", False), .ErrorLogFileName = logFile}
        Dim name As String = "Users " & unique
        ' Scan Profiles Manager (Users/Groups) > New: the account profile wizard, name and one account, Finish.
        WhenShown(Function(f) TypeOf f Is frmUserProfiles,
                  Sub(manager)
                      WhenShown(Function(f) TypeOf f Is frmAccountProfile,
                                Sub(wizard)
                                    Find(Of TextBox)(wizard, "txtProfileName").Text = name
                                    Find(Of TextBox)(wizard, "txtSpecifyAccountName").Text = "CORP\alice"
                                    Find(Of Button)(wizard, "cmdAddAccount").PerformClick()
                                    ' Armed before Finish, so a message box shown while saving is
                                    ' closed and Finish can return.
                                    CloseMessageBox()
                                    Find(Of Button)(wizard, "cmdFinish").PerformClick()
                                End Sub)
                      Find(Of Button)(manager, "CmdNew").PerformClick()
                      manager.Close()
                  End Sub)
        ' Blocks until the manager is closed by the watcher above.
        profiles.InvokeUserProfileDialog()

        Dim saved As New List(Of String)
        profiles.GetSavedUserProfile(saved)
        Assert.Contains(name, saved)
        Dim accounts As New Dictionary(Of String, List(Of String))
        Assert.True(profiles.GetProfileDetails(name, accounts))
        ' The profile holds exactly the one account added in the wizard.
        Assert.Equal({"CORP\alice"}, accounts.Keys.ToArray())
    End Sub

    <Fact>
    Public Sub ShareProfile_IsSaved_AndReadBack()
        Dim profiles As New ShareProfile With {.AppPath = mGlob.CurrentPath("", False), .ErrorLogFileName = logFile}
        Dim name As String = "Shares " & unique
        ' Scan Profiles Manager (Shares) > New: name and a typed share path, Add, OK.
        WhenShown(Function(f) TypeOf f Is frmShareProfile,
                  Sub(form)
                      Find(Of TextBox)(form, "txtProfileName").Text = name
                      Find(Of TextBox)(form, "txtFolderPath").Text = "\\FS01\Finance"
                      Find(Of Button)(form, "cmdAddFolder").PerformClick()
                      Find(Of Button)(form, "cmdOK").PerformClick()
                  End Sub)
        ' Blocks until the form is closed.
        profiles.InvokeShareProfileDialog()

        Dim saved As New List(Of String)
        profiles.GetSavedShareProfile(saved)
        Assert.Contains(name, saved)
        Dim shares As New List(Of ShareDomainWrapper)
        Assert.True(profiles.GetProfileDetails(name, shares))
        ' One share for the single path added.
        Assert.Single(shares)
    End Sub

    ' Computer profiles made on the Scan Profile form.
    ''' <summary>Scan Profiles Manager (Computers) > New: the Scan Profile form handed to the action.</summary>
    Private Shared Sub OnNewComputerProfile(ByVal scanner As ScanProfile, ByVal action As Action(Of Form))
        ' Collects the manager and profile forms so they can be disposed after the modal dialog
        ' returns.
        Dim opened As New List(Of Form)
        WhenShown(Function(f) f.Name = "frmScanProfileMgr",
                  Sub(manager)
                      opened.Add(manager)
                      WhenShown(Function(f) f.Name = "frmScanProfile", Sub(form)
                                                                           opened.Add(form)
                                                                           action(form)
                                                                       End Sub)
                      ' Opens the Scan Profile form modally; the inner watcher handles it, and the
                      ' manager is closed once that form ends.
                      Find(Of Button)(manager, "cmdNew").PerformClick()
                      manager.Close()
                  End Sub)
        ' Blocks until the manager closes; the action runs inside this call.
        scanner.ShowProfileMgrDialog(Nothing)
        ' Disposed here: left to Mono's finaliser after the display has gone, they end the run with an error.
        opened.ForEach(Sub(f) f.Dispose())
    End Sub

    <Fact>
    Public Sub ComputerProfile_ComputerChosenOnTheForm_IsSaved_AndReadBack()
        Dim scanner As ScanProfile = NewScanner()
        Dim name As String = "Chosen " & unique
        OnNewComputerProfile(scanner, Sub(form)
                                          Find(Of TextBox)(form, "txtProfileName").Text = name
                                          ' The first profile-type option, under which a computer
                                          ' is typed and added.
                                          Find(Of RadioButton)(form, "_optProfileType_0").Checked = True
                                          Find(Of TextBox)(form, "txtComputer").Text = "CORP\FS01"
                                          Find(Of Button)(form, "cmdAdd").PerformClick()
                                          ' Armed before OK so a message box shown while saving
                                          ' does not block it.
                                          CloseMessageBox()
                                          Find(Of Button)(form, "cmdOk").PerformClick()
                                          ' Closed by hand if OK left it open, so the modal loop
                                          ' ends and the assertion below reports the failure.
                                          If form.Visible Then form.Close()
                                      End Sub)
        Dim computers As Object = Nothing, count As Object = 0
        Assert.True(scanner.GetProfileComputerList(name, "CORP", computers, count))
        ' Only the added computer, bare, because a domain is given.
        Assert.Equal({"FS01"}, CType(computers, Object()).Cast(Of String)().ToArray())
    End Sub

    ' A computer list imported, then the IP-address type chosen with its file but not yet imported.
    <Fact>
    Public Sub ComputerProfile_IPAddressTypeAfterAnImportedComputerList_SavesOnlyTheIPAddressList()
        Dim scanner As ScanProfile = NewScanner()
        Dim name As String = "Switched " & unique
        Dim computersFile As String = Path.Combine(folder, "computers.txt"), addressesFile As String = Path.Combine(folder, "addresses.txt")
        System.IO.File.WriteAllLines(computersFile, {"CORP\DC01"})
        System.IO.File.WriteAllLines(addressesFile, {"10.0.0.20"})
        ' Invokes the private shared click handler with the indexed import button as sender, which
        ' tells it which list to import; a box closer is armed first because the import may show
        ' one.
        Dim import = Sub(form As Form, index As Integer)
                         CloseMessageBox()
                         form.GetType().GetMethod("cmdImportEntries_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Find(Of Button)(form, "_cmdImportEntries_" & index), EventArgs.Empty})
                     End Sub
        OnNewComputerProfile(scanner, Sub(form)
                                          Find(Of TextBox)(form, "txtProfileName").Text = name
                                          ' Imports the computer list first, so the form holds
                                          ' entries of that type before the type changes.
                                          Find(Of RadioButton)(form, "_optProfileType_2").Checked = True
                                          Find(Of TextBox)(form, "txtComputerListFileName").Text = computersFile
                                          import(form, 0)
                                          ' Switches to the IP-address type and names its file
                                          ' without importing it.
                                          Find(Of RadioButton)(form, "_optProfileType_3").Checked = True
                                          Find(Of TextBox)(form, "txtIPAddressListFileName").Text = addressesFile
                                          CloseMessageBox()
                                          Find(Of Button)(form, "cmdOk").PerformClick()
                                          ' If OK left the form open because the address list was
                                          ' not yet imported, it is imported and OK is pressed
                                          ' again.
                                          If form.Visible Then
                                              import(form, 1)
                                              CloseMessageBox()
                                              Find(Of Button)(form, "cmdOk").PerformClick()
                                          End If
                                          If form.Visible Then form.Close()
                                      End Sub)
        Dim computers As Object = Nothing, count As Object = 0
        Assert.True(scanner.GetProfileComputerList(name, Nothing, computers, count))
        ' The address in the file comes back as CORP\FS01, and DC01 from the earlier import is not
        ' kept.
        Assert.Equal({"CORP\FS01"}, CType(computers, Object()).Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub ComputerProfile_WindowsVersions_InBrowserMode_ListsTheNetworksDomains()
        ' A shared setting that stays in effect after this test; other tests set the mode they
        ' need themselves.
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
        Dim domains As String() = Nothing
        OnNewComputerProfile(NewScanner(), Sub(form)
                                               ' Armed first, since choosing the type may show a
                                               ' message box.
                                               CloseMessageBox()
                                               Find(Of RadioButton)(form, "_optProfileType_1").Checked = True
                                               ' The domain names shown for the chosen type, read
                                               ' before the form is closed.
                                               domains = Find(Of ListBox)(form, "lstDomainList").Items.Cast(Of Object)().Select(Function(d) CStr(d)).ToArray()
                                               form.Close()
                                           End Sub)
        ' Sorted, since only which domains are listed matters.
        Assert.Equal({"CORP", "LAB"}, domains.OrderBy(Function(d) d).ToArray())
    End Sub

    ' Scan Profiles Manager (Computers) > New > Browse and Select, the whole domain CORP ticked (its computers not yet loaded), in both enumeration modes.
    <Fact>
    Public Sub ComputerProfile_DomainTickedInTheBrowseTree_HoldsOnlyItsComputers()
        ' The program's start (the stores the directory's domains are listed in).
        StartProgramStores()
        ' Stores a connection and a temporary entry for CORP with its account, so the Active
        ' Directory mode can bind without asking.
        ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.example.local", 0, False, "CORP\Administrator", False, "Connected", "P@ssw0rd", True)
        ADConnectionManager.SaveInTempTable("CORP", "CORP\Administrator", "P@ssw0rd", False)
        ' The same steps run in both enumeration modes; the mode is set back to BrowserService
        ' after the loop.
        For Each mode In {mGlob.ServerEnumeration.BrowserService, mGlob.ServerEnumeration.ActiveDirectory}
            ADConnectionManager.EnumerationMode = mode
            Dim scanner As ScanProfile = NewScanner()
            ' The mode is part of the name, so each pass saves its own profile.
            Dim name As String = "Ticked " & mode & unique
            Dim opened As New List(Of Form)
            OnNewComputerProfile(scanner, Sub(form)
                                              Find(Of TextBox)(form, "txtProfileName").Text = name
                                              Find(Of RadioButton)(form, "_optProfileType_0").Checked = True
                                              WhenShown(Function(f) f.Name = "frmBrowseComputers",
                                                        Sub(picker)
                                                            opened.Add(picker)
                                                            ' Activation fills the tree, which bare Xvfb never
                                                            ' triggers.
                                                            GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(picker, {EventArgs.Empty})
                                                            Dim tree As TreeView = Find(Of TreeView)(picker, "tvwEnterprise")
                                                            ' Found by key under the first root; WinForms key
                                                            ' lookup ignores case.
                                                            Dim corp As TreeNode = tree.Nodes(0).Nodes("corp")
                                                            corp.Checked = True
                                                            ' Ticking alone is not enough: the node click is
                                                            ' raised so the form's own click handling sees the
                                                            ' tick before OK.
                                                            GetType(TreeView).GetMethod("OnNodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, {New TreeNodeMouseClickEventArgs(corp, MouseButtons.Left, 1, 0, 0)})
                                                            Find(Of Button)(picker, "cmdOK").PerformClick()
                                                        End Sub)
                                              ' Opens the browse picker modally; the watcher above
                                              ' handles it.
                                              Find(Of Button)(form, "cmdAddFrom").PerformClick()
                                              CloseMessageBox()
                                              Find(Of Button)(form, "cmdOk").PerformClick()
                                              If form.Visible Then form.Close()
                                          End Sub)
            ' The picker is disposed here too, for the same reason as the forms above.
            opened.ForEach(Sub(f) f.Dispose())
            Dim computers As Object = Nothing, count As Object = 0
            Assert.True(scanner.GetProfileComputerList(name, "CORP", computers, count))
            ' The ticked domain, whose computers were not loaded, must give exactly its three
            ' computers.
            Assert.Equal({"DC01", "FS01", "WS01"}, CType(computers, Object()).Cast(Of String)().OrderBy(Function(c) c).ToArray())
        Next
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
    End Sub

    ' Scan Profiles Manager (Shares) > New > Add From: a share ticked in the picker's tree (Domains > CORP > group > FS01) is saved by its UNC path.
    <Fact>
    Public Sub ShareProfile_ShareChosenInTheTree_IsSavedAsItsUncPath()
        ' The program's start (the network's domains, which the picker shows) and its main window's report store.
        Directory.CreateDirectory(mGlob.CurrentPath("Settings", True))
        ' The program's stores and domains are set up before the report store is checked.
        StartProgramStores()
        ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Reports")
        Dim profiles As New ShareProfile With {.AppPath = mGlob.CurrentPath("", False), .ErrorLogFileName = logFile}
        Dim name As String = "Tree " & unique
        Dim opened As New List(Of Form)
        ' Raises the tree's node click for a node, as a mouse click would.
        Dim click = Sub(node As TreeNode) GetType(TreeView).GetMethod("OnNodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(node.TreeView, {New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
        WhenShown(Function(f) TypeOf f Is frmShareProfile,
                  Sub(form)
                      Find(Of TextBox)(form, "txtProfileName").Text = name
                      WhenShown(Function(f) f.Name = "frmEnterpriseWithShares",
                                Sub(picker)
                                    opened.Add(picker)
                                    ' Activated fills the tree; bare Xvfb never raises it.
                                    GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(picker, {EventArgs.Empty})
                                    ' CORP is found under the last root node of the picker's tree.
                                    Dim corp As TreeNode = Find(Of TreeView)(picker, "tvwEnterprise").Nodes.Cast(Of TreeNode)().Last().Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
                                    ' Expanding loads the children, the groups under CORP and then
                                    ' FS01's shares; FS01 is found one group level down.
                                    corp.Expand()
                                    Dim fs01 As TreeNode = corp.Nodes.Cast(Of TreeNode)().SelectMany(Function(g) g.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = "FS01")
                                    fs01.Expand()
                                    ' The share node is matched by the end of its text.
                                    click(fs01.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text.EndsWith("Finance")))
                                    Find(Of Button)(picker, "cmdOK").PerformClick()
                                    ' Closed by hand if OK did not close it.
                                    If picker.Visible Then picker.Close()
                                End Sub)
                      ' Opens the share picker modally; OK then saves the profile.
                      Find(Of Button)(form, "AddServer").PerformClick()
                      Find(Of Button)(form, "cmdOK").PerformClick()
                      If form.Visible Then form.Close()
                  End Sub)
        profiles.InvokeShareProfileDialog()
        opened.ForEach(Sub(f) f.Dispose())

        Dim shares As New List(Of ShareDomainWrapper)
        Assert.True(profiles.GetProfileDetails(name, shares))
        ' The saved share is its full UNC path.
        Assert.Equal({"\\FS01\Finance"}, shares.Select(Function(x) x.SharePath).ToArray())
    End Sub

    ' The program's start: its stores and the network's domains.
    Private Shared Sub StartProgramStores()
        ' Run in this order: the required DLL check must pass, then the MDAC check, then
        ' Initialize.
        Assert.True(ReportScheduling.StartupHelpers.CheckRequiredDlls())
        ReportScheduling.StartupHelpers.CheckMDAC()
        ReportScheduling.StartupHelpers.Initialize()
    End Sub

    ' Active Directory mode, the connection manager cancelled for the domain, which is given by name with no domain node.
    <Fact>
    Public Sub SharePicker_DomainByNameWithoutBinding_ListsNoComputers_AndEndsItsWork()
        StartProgramStores()
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
        ' Used without being shown; the fill is called directly.
        Dim picker As New DomainTreeForms.DomainTreeForm()
        ' Closing the connection manager cancels the binding for the domain.
        WhenShown(Function(f) f.Name = "frmConnectionManager", Sub(f) f.Close())
        Try
            ' Domain LAB given by name with no domain node and no stored connection.
            picker.FillTreeWithComputersEXForShares(picker.tvwEnterprise, Nothing, False, "unchecked", "LAB", True)
        Finally
            ' Restores the shared mode and disposes the picker even if the fill throws; the
            ' assertions below still read the tree's nodes afterwards.
            ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
            picker.Dispose()
        End Try
        ' The tree holds only the single "not found" node.
        Assert.Equal({"No Servers/Workstations found"}, picker.tvwEnterprise.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        ' The shared busy flag must be off again after the fill.
        Assert.False(mGlob.Processing)
    End Sub

    ' The share picker saving a Power Search task's hosts as a scan profile: the option is kept with the task, where the task reads it.
    <Fact>
    Public Sub SharePicker_SearchTaskOnAScanProfile_KeepsTheProfileWithTheTask()
        StartProgramStores()
        ' The search's options are saved in the Power Search store, which must exist first.
        ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Power Search")
        Dim task As String = "Search " & unique
        Dim picker As New DomainTreeForms.DomainTreeForm()
        ' Saves a host-input option of the scan-profile kind for Report213, with the profile name
        ' and type; True marks it as a search task named by the last argument.
        picker.SavePermissionReportHostInputOption("Report213", mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile, "Profile " & unique, mVariables.ScanProfileTypeEnum.spTypeSelectedComputerList, 0, True, task)
        picker.Dispose()
        Dim profile As String = Nothing, type As mVariables.ScanProfileTypeEnum
        ' A shared flag; the read goes to the search tasks only while it is True, and Finally
        ' clears it so later tests read report options.
        ReportScheduling.DatabaseHelper.IsSearchReport = True
        Try
            ' The read returns the option as a Short and gives the profile name and type through
            ' its by-reference arguments.
            Assert.Equal(CShort(mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile), ReportScheduling.DatabaseHelper.GetPermissionReportHostInputOption(task, profile, type))
        Finally
            ReportScheduling.DatabaseHelper.IsSearchReport = False
        End Try
        ' The profile name saved with the task comes back unchanged.
        Assert.Equal("Profile " & unique, profile)
    End Sub

    ' The account picker's fills with their defaults: a forced fill of domains only, under the root it adds,
    ' and scan profiles with the default ShowLine, under their header.
    <Fact>
    Public Sub AccountPicker_FillsWithTheirDefaults_AddTheirRootNodes()
        StartProgramStores()
        ' Browser mode, so the domains come from the sample network.
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
        Dim dlg As New frmAccLoadDlg
        Try
            ' A forced fill of domains only, with the arguments shown.
            dlg.FillTreeWithDomainsEXWithSeperator(dlg.tvwUserListServers, True, True, "computers", True)
            ' The added root's children are a "Domains" entry followed by each domain of the
            ' sample network.
            Assert.Equal({"Domains", "CORP", "LAB"}, dlg.tvwUserListServers.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
            dlg.FillTreeWithScanProfileComputersWithDomains(dlg.tvwUserListServers, False, False)
            ' The scan profile fill adds its header node under this key.
            Assert.True(dlg.tvwUserListServers.Nodes.ContainsKey("SCANROOTSlash"))
        Finally
            dlg.Dispose()
        End Try
    End Sub

    ' A store whose account table lacks its columns, so the profile's accounts cannot be written: Finish does not report it saved.
    <Fact>
    Public Sub UserProfile_AccountsNotWritten_IsNotReportedSaved()
        Dim profiles As New UserProfile With {.AppPath = mGlob.CurrentPath("", False), .ErrorLogFileName = logFile}
        ' The user profile store in the data folder.
        Dim store As String = Path.Combine(profiles.AppPath, UserProfile.ENTERPRISE_USER_PROFILE_DATABASE)
        Dim saved As Boolean
        WhenShown(Function(f) TypeOf f Is frmUserProfiles,
                  Sub(manager)
                      WhenShown(Function(f) TypeOf f Is frmAccountProfile,
                                Sub(wizard)
                                    Dim cn As Object = Nothing
                                    ' While the wizard is open, the account table is replaced by
                                    ' one with only a Profile Name column, so writing the
                                    ' profile's accounts fails.
                                    mGlob.OpenConnection(cn, store)
                                    cn.Execute("DROP TABLE [tblUserSavedProfileDetails]")
                                    cn.Execute("Create table [tblUserSavedProfileDetails] ([Profile Name] Text(150))")
                                    mGlob.CloseConnection(cn)
                                    Find(Of TextBox)(wizard, "txtProfileName").Text = "Unsaved " & unique
                                    Find(Of TextBox)(wizard, "txtSpecifyAccountName").Text = "CORP\alice"
                                    Find(Of Button)(wizard, "cmdAddAccount").PerformClick()
                                    Find(Of Button)(wizard, "cmdFinish").PerformClick()
                                    ' DialogResult OK after Finish would mean the profile was
                                    ' reported as saved.
                                    saved = wizard.DialogResult = DialogResult.OK
                                    ' If reported saved, the box shown is closed; otherwise the
                                    ' wizard is closed by hand so the manager's click returns.
                                    If saved Then CloseMessageBox() Else wizard.Close()
                                End Sub)
                      Find(Of Button)(manager, "CmdNew").PerformClick()
                      manager.Close()
                  End Sub)
        Try
            profiles.InvokeUserProfileDialog()
        Finally
            ' The next profile test makes the store anew.
            File.Delete(store)
        End Try
        ' The outcome is checked only after the dialog has ended and the store is deleted.
        Assert.False(saved)
    End Sub
End Class
