' Tests of 001's built-in reports and Power Search, driving the forms as a user would over the sample
' network (bin/Network/SampleNetwork.xml: \\FS01\Finance, CORP\Finance may modify, Payroll and Reports below).
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports ReportScheduling
Imports NTFSAUDITOR

Public Class BuiltinReportTests
    Implements IDisposable
    Private Shared started As Boolean
    Private Shared ReadOnly messages As New List(Of String)
    Private Shared answer As Timer

    Public Sub New()
        If started Then
            answer.Start()
            Return
        End If
        started = True
        If Environment.GetEnvironmentVariable("SECURITY_COMMON_APPDATA") Is Nothing Then
            Environment.SetEnvironmentVariable("SECURITY_COMMON_APPDATA", Path.Combine(Path.GetTempPath(), "p001d-" & Guid.NewGuid().ToString("N")))
        End If
        ' The program's own start (MyApplication_Startup), without the splash.
        Directory.CreateDirectory(mGlob.CurrentPath("Export", True))
        Directory.CreateDirectory(mGlob.CurrentPath("Settings", True))
        Dim settings As String = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
        If Not File.Exists(settings) Then DatabaseHelper.CheckandCreateDatabaseSettings(settings, "MDB", False, "", "", ADConnectionManager.EnumerationMode)
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        Assert.True(StartupHelpers.CheckRequiredDlls())
        StartupHelpers.CheckMDAC()
        StartupHelpers.Initialize()
        ' Answers every message box with Yes/OK, noting its text.
        answer = New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                        If f.Visible AndAlso f.GetType().Name = "MessageBoxForm" Then
                                            Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                            messages.Add(CStr(text.GetValue(f)))
                                            Dim b = f.Controls.OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "") = "Yes")
                                            If b IsNot Nothing Then b.PerformClick() Else f.Close()
                                        End If
                                    Next
                                    ' The progress window starts collecting when activated, which bare Xvfb never does;
                                    ' the configuration wizard the main window may open is closed.
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                        If f.Visible AndAlso f.Name = "frmStartupWizard" Then f.Close()
                                        If f.Visible AndAlso (f.Name = "frmProgressDialog" OrElse f.Name = "frmFindProgressDialog") AndAlso f.Tag Is Nothing Then
                                            f.Tag = "activated"
                                            GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                                        End If
                                    Next
                                End Sub
        answer.Start()
        ' The report windows open inside the shown main window (their progress boxes count only when visible).
        ProgramMainForm().Show()
    End Sub

    ' Message boxes are answered only while this class's tests run; other classes count their own.
    Public Sub Dispose() Implements IDisposable.Dispose
        answer.Stop()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal owner As Control, ByVal name As String) As T
        Return CType(owner.Controls.Find(name, True)(0), T)
    End Function

    ' The program's main window (its My.Forms.MainForm), the report windows' MDI parent.
    Private Shared Function ProgramMainForm() As Form
        Dim forms = GetType(MainForm).Assembly.GetType("My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return CType(forms.GetType().GetProperty("MainForm").GetValue(forms), Form)
    End Function

    Private Shared Function Column(ByVal grid As DataGridView, ByVal header As String) As List(Of String)
        Dim col = grid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.HeaderText = header)
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(col.Index).Value & "")).ToList()
    End Function

    ''' <summary>
    ''' Print/Preview shows the viewer with the grid's rows, whose Print writes the printer's PDF;
    ''' E-mail opens the e-mail dialog with the report's name as subject.
    ''' </summary>
    Private Shared Function PreviewPrintAndEmail(ByVal preview As ToolStripItem, ByVal email As ToolStripItem, ByVal rows As Integer, ByVal name As String) As String
        Dim printer As String = Path.Combine(Path.GetTempPath(), "p001i-printer-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("PELVERA_PRINTER_FOLDER", printer)
        Dim seen As New List(Of String)
        Dim watch As New Timer With {.Interval = 100}
        AddHandler watch.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       If f.Visible AndAlso f.GetType().Name = "ViewerWindow" Then
                                           watch.Stop()
                                           seen.Add("viewer " & f.Controls.OfType(Of DataGridView)().Single().RowCount)
                                           f.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().First(Function(b) b.Text = "Print").PerformClick()
                                           f.Close()
                                       ElseIf f.Visible AndAlso f.Text = "E-mail Report" Then
                                           watch.Stop()
                                           seen.Add("mail " & f.Controls.OfType(Of TextBox)().First(Function(t) t.Text <> "").Text)
                                           f.CancelButton.PerformClick()
                                       End If
                                   Next
                               End Sub
        watch.Start()
        preview.PerformClick()
        Dim pdf As String = Assert.Single(Directory.GetFiles(printer, name & "_*.pdf", SearchOption.AllDirectories))
        watch.Start()
        email.PerformClick()
        Assert.Equal({"viewer " & rows, "mail " & name}, seen)
        Return pdf
    End Function

    ''' <summary>The permission wizard with its report chosen on step 1.</summary>
    Private Shared Function OpenPermissionWizard(ByVal info As BuiltinReportSelectionInfo) As frmBRWizardForPermission
        Dim wizard As New frmBRWizardForPermission, key As String = info.ReportKey
        wizard.BRSelectionInfoObject = info
        wizard.Show()
        Dim tree = Find(Of TreeView)(wizard, "tvwBuiltinReport")
        tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Name = key)
        Find(Of Button)(wizard, "cmdCancel").PerformClick()
        Return wizard
    End Function

    Private Shared Function FolderReportInfo() As BuiltinReportSelectionInfo
        Return New BuiltinReportSelectionInfo With {.ReportName = "List of permissions for folders", .ReportKey = "Report211",
            .ReportCategory = "Permissions", .IspermissionReport = True, .IsDialogCancelled = True}
    End Function

    <Fact>
    Public Sub BuiltinFolderPermissionReport_ShowsTheShareAndItsSubfoldersAccounts()
        Dim info = FolderReportInfo()
        Dim wizard = OpenPermissionWizard(info)
        Find(Of TextBox)(wizard, "txtFolderPath").Text = "\\FS01\Finance"
        Find(Of Button)(wizard, "cmdAddFolder").PerformClick()
        Find(Of Button)(wizard, "cmdCancel").PerformClick()
        Assert.False(info.IsDialogCancelled)

        ' As frmViewBuiltinReports opens it once the wizard is closed.
        Dim report As New frmBuiltinReport
        report.BRSelectionInfoObject = info
        report.MdiParent = ProgramMainForm()
        report.Show()
        report.Collect(False)
        Dim accounts = Column(report.Grd1, "User Name")
        Assert.Contains("CORP\Finance", accounts)
        Assert.Contains("CORP\Payroll", accounts)
        Assert.Contains("Payroll", Column(report.Grd1, "Sub-Folders"))
        report.Close()
    End Sub

    ' Report213 goes to the folder collector with each folder's sub-folder options and the report's "Do not
    ' display folders ..." box. Unticked: Finance and all its sub-folders; ticked: Reports\2026 (nothing of its own) left out.
    <Fact>
    Public Sub BuiltinAllFolderPermissions_SubfoldersListedOrHiddenByTheSamePermissionsBox()
        For Each hide In {False, True}
            Dim info As New BuiltinReportSelectionInfo With {.ReportName = "List of all permissions for folders (Inherited & Explicit)", .ReportKey = "Report213",
                .ReportCategory = "Permissions", .IspermissionReport = True, .IsDialogCancelled = True}
            Dim wizard = OpenPermissionWizard(info)
            Find(Of TextBox)(wizard, "txtFolderPath").Text = "\\FS01\Finance"
            Find(Of Button)(wizard, "cmdAddFolder").PerformClick()
            Find(Of CheckBox)(wizard, "chkHideIdenticalPermissions").Checked = hide
            Find(Of Button)(wizard, "cmdCancel").PerformClick()
            Dim report As New frmBuiltinReport With {.BRSelectionInfoObject = info, .MdiParent = ProgramMainForm()}
            report.Show()
            report.Collect(False)
            Assert.Equal({"2026", "Finance", "Payroll", "Reports"}.Skip(If(hide, 1, 0)), Column(report.Grd1, "Sub-Folders").Where(Function(f) f <> "").Distinct().OrderBy(Function(f) f))
            report.Close()
        Next
    End Sub

    <Fact>
    Public Sub BuiltinPermissionWizard_NoFolder_FinishStaysOffUntilOneIsAdded()
        Dim info = FolderReportInfo()
        Dim wizard = OpenPermissionWizard(info)
        Dim finish = Find(Of Button)(wizard, "cmdCancel")
        Assert.False(finish.Enabled)
        finish.PerformClick()
        Assert.True(info.IsDialogCancelled)
        Assert.True(wizard.Visible)
        Find(Of TextBox)(wizard, "txtFolderPath").Text = "\\FS01\Public"
        Find(Of Button)(wizard, "cmdAddFolder").PerformClick()
        Assert.True(finish.Enabled)
        wizard.Close()
    End Sub

    <Fact>
    Public Sub PowerSearch_RunSavedListedReloadedAndDeleted()
        Dim name As String = "p001d " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim info As New BuiltinReportSelectionInfo With {.ReportCategory = "Power Search", .IspermissionReport = True, .IsSearchReport = True, .IsDialogCancelled = True}
        DatabaseHelper.IsSearchReport = True
        Dim wizard As New frmPowerSearchWizard("DACL")
        wizard.BRSelectionInfoObject = info
        wizard.ASACLInfo = New AuditInfoSelection
        wizard.IsInputFromActionPane = False
        wizard.Show()
        Dim nextButton = Find(Of Button)(wizard, "cmdCancel")
        Find(Of TextBox)(wizard, "txtFolderPath").Text = "\\FS01\Finance"
        Find(Of Button)(wizard, "cmdAddFolder").PerformClick()
        nextButton.PerformClick()
        Find(Of TreeView)(wizard, "trvBasicPermissions").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Modify").Checked = True
        nextButton.PerformClick()
        nextButton.PerformClick()
        Find(Of TextBox)(wizard, "txtReportName").Text = name
        Find(Of TextBox)(wizard, "txtReportDecription").Text = "Modify on Finance"
        nextButton.PerformClick()
        Assert.False(info.IsDialogCancelled)

        ' The run, as MainForm opens the results.
        Dim results As New frmPowerSearchReports
        results.BRSelectionInfoObject = info
        results.MdiParent = ProgramMainForm()
        results.Show()
        results.Collect(False)
        Dim found = Column(results.Grd1, "User/Group Name")
        Assert.Contains("CORP\Finance", found)
        Assert.Contains("CORP\Payroll", found)
        ' Its toolbar: the status line, Find, Print/Preview and E-mail.
        Assert.Contains(Today.Year.ToString(), results.lblGenerated.Text)
        messages.Clear()
        results.txtFind.Text = "payroll"
        results.find.PerformClick()
        Assert.Contains(messages, Function(m) m.Contains(" occurrence(s) of ""payroll"" found."))
        PreviewPrintAndEmail(results.preview, results.email, results.Grd1.RowCount, name)
        results.Close()

        ' Saved Search lists it; Edit loads the folder with its settings as saved.
        Dim saved As New frmSearchMain
        saved.MObjReportInfo = New BuiltinReportSelectionInfo
        saved.MobjAuditInfo = New AuditInfoSelection
        saved.Show()
        Dim list = Find(Of ListView)(saved, "lstSavedReports")
        Dim item = list.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = name)
        Dim edit As New frmPowerSearchWizard
        edit.BRSelectionInfoObject = New BuiltinReportSelectionInfo
        edit.IsSearchLoaded = True
        edit.SearchReportName = name
        edit.Show()
        Dim folder = Find(Of ListView)(edit, "lvwFolders").Items(0)
        Assert.Equal("\\FS01\Finance", folder.Text)
        Assert.Equal("True", folder.SubItems(1).Text)
        Assert.Equal("All", folder.SubItems(2).Text)
        Assert.True(Find(Of TreeView)(edit, "trvBasicPermissions").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Modify").Checked)
        edit.Close()

        ' Delete (confirmed): gone from the list.
        item.Selected = True
        Find(Of Button)(saved, "CmdDelete").PerformClick()
        Assert.DoesNotContain(name, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        saved.Close()
    End Sub

    <Fact>
    Public Sub BuiltinReport_Toolbar_FindPreviewPrintAndEmail()
        ' After a Power Search (which leaves the shared search flag set).
        DatabaseHelper.IsSearchReport = True
        Dim info = FolderReportInfo()
        Dim wizard = OpenPermissionWizard(info)
        Find(Of TextBox)(wizard, "txtFolderPath").Text = "\\FS01\Finance"
        Find(Of Button)(wizard, "cmdAddFolder").PerformClick()
        Find(Of Button)(wizard, "cmdCancel").PerformClick()
        Dim report As New frmBuiltinReport
        report.BRSelectionInfoObject = info
        report.MdiParent = ProgramMainForm()
        report.Show()
        report.Collect(False)
        Assert.Contains(Today.Year.ToString(), report.lblGeneratedDate.Text)
        Assert.Equal("Status: Success", report.lblStatus.Text)

        ' Find: the cells that hold the text turn yellow, a message counts them.
        messages.Clear()
        report.txtFind.Text = "payroll"
        report.find.PerformClick()
        Dim hits = report.Grd1.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)()).Where(Function(c) c.Style.BackColor = Drawing.Color.Yellow).ToList()
        Assert.NotEmpty(hits)
        Assert.Contains(hits.Count & " occurrence(s) of ""payroll"" found. Scroll down to view other occurrence(s), if any.", messages)

        ' The printed page carries a line wider than the page over the next lines: every column is printed.
        Dim pdf As String = PreviewPrintAndEmail(report.preview, report.email, report.Grd1.RowCount, info.ReportName)
        Dim printed As String = String.Concat(Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(pdf), "^\((.*)\) Tj T\*$", Text.RegularExpressions.RegexOptions.Multiline).Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value))
        Assert.Contains("| Inherited | Security", printed)
        Assert.Contains("| Modify | This folder, subfolders and files", Text.RegularExpressions.Regex.Replace(printed, " +\|", " |"))
        report.Close()
    End Sub

    ' p001n: Built-in > Shares and Resources > List of Shares, one server ticked in the wizard's domain tree.
    <Fact>
    Public Sub BuiltinListOfShares_ServerTickedInTheDomainTree_IsTheReportsServer()
        Dim info As New BuiltinReportSelectionInfo With {.ReportName = "List of Shares", .ReportKey = "Report16",
            .ReportCategory = "Shares and Resources", .IsDialogCancelled = True}
        Dim wizard As New frmBRWizard
        wizard.BRSelectionInfoObject = info
        wizard.Show()
        wizard.tvwBuiltinReports.SelectedNode = wizard.tvwBuiltinReports.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Name = "Report16")
        wizard.cmdCancel.PerformClick()
        wizard.optDomServers1.Checked = True
        Dim corp = wizard.tvwDomServers.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
        corp.Expand()
        Assert.Equal({"Domain Controllers", "Servers/Workstations"}, corp.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(t) t).ToArray())
        wizard.tvwDomServers.Nodes.Find("DCORP\FS01", True).Single().Checked = True
        wizard.cmdCancel.PerformClick()
        wizard.cmdCancel.PerformClick()
        Assert.False(info.IsDialogCancelled)
        Assert.Equal("\\FS01", CStr(info.ServerList(0)))
    End Sub

    ' i23: a network file of its own, \\FS9\Data on a real folder: Finance may modify and bob reads the root; Sub gives
    ' alice Full Control and denies bob; Sub\own.txt has its own entry for bob; Deep and the other files inherit.
    ' FS9's local Administrators (BUILTIN\Administrators, Full Control everywhere) holds carol, a domain user in no other
    ' group, and dave, a user of FS9, who may modify Sub\own.txt; FS9's own local group Editors holds dave and may read
    ' Sub (that folder only). Ticks "Include group membership information" on the folder page.
    Private Shared membership As Boolean
    Private Shared Function OwnNetworkReport(ByVal key As String, ByVal name As String, ParamArray accounts() As String) As frmBuiltinReport
        Dim root As String = Path.Combine(Path.GetTempPath(), "i23-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "share", "Sub", "Deep"))
        For Each f In {"root.txt", "Sub/own.txt", "Sub/Deep/deep.txt"}
            File.WriteAllText(Path.Combine(root, "share", f), f)
        Next
        Const D As String = "S-1-5-21-1000-2000-3000-"
        File.WriteAllText(Path.Combine(root, "net.xml"),
            "<Network><Domain name=""CORP"" dns=""corp.example.local"" controller=""DC01"" sid=""S-1-5-21-1000-2000-3000"">" &
            "<Account type=""User"" name=""alice"" sid=""" & D & "1104"" /><Account type=""User"" name=""bob"" sid=""" & D & "1105"" />" &
            "<Account type=""Global Group"" name=""Finance"" sid=""" & D & "1108""><Member>alice</Member><Member>bob</Member></Account>" &
            "<Account type=""User"" name=""carol"" sid=""" & D & "1106"" />" &
            "<Computer name=""FS9"" role=""Member"" sid=""S-1-5-21-9000-9000-9000""><Account type=""User"" name=""dave"" sid=""S-1-5-21-9000-9000-9000-1001"" />" &
            "<Account type=""Local Group"" name=""Administrators"" sid=""S-1-5-32-544""><Member>CORP\carol</Member><Member>dave</Member></Account>" &
            "<Account type=""Local Group"" name=""Editors"" sid=""S-1-5-21-9000-9000-9000-1002""><Member>dave</Member></Account><Share name=""Data"" path=""D:\Data"" folder=""share"">" &
            "<Security path="""" sddl=""O:BAG:SYD:PAI(A;OICI;FA;;;BA)(A;OICI;0x1301bf;;;" & D & "1108)(A;OICI;0x1200a9;;;" & D & "1105)S:(AU;OICISAFA;FA;;;" & D & "1104)"" />" &
            "<Security path=""Sub"" sddl=""O:BAG:SYD:AI(A;OICI;FA;;;" & D & "1104)(D;OICI;FA;;;" & D & "1105)(A;;0x1200a9;;;S-1-5-21-9000-9000-9000-1002)(A;OICIID;FA;;;BA)(A;OICIID;0x1301bf;;;" & D & "1108)"" />" &
            "<Security path=""Sub\own.txt"" sddl=""O:BAG:SYD:AI(A;;0x1200a9;;;" & D & "1105)(A;;0x1301bf;;;S-1-5-21-9000-9000-9000-1001)(A;ID;FA;;;BA)(A;ID;FA;;;" & D & "1104)"" />" &
            "</Share></Computer></Domain></Network>")
        Dim previous As String = Environment.GetEnvironmentVariable("SECURITY_NETWORK_FILE")
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", Path.Combine(root, "net.xml"))
        Try
            ' The wizard as frmViewBuiltinReports opens it: the report, its accounts (if it asks for them), the share.
            Dim info As New BuiltinReportSelectionInfo With {.ReportName = name, .ReportKey = key, .ReportCategory = "Permissions", .IspermissionReport = True, .IsDialogCancelled = True}
            Dim wizard As New frmBRWizardForPermission
            wizard.BRSelectionInfoObject = info
            wizard.Show()
            Dim tree = Find(Of TreeView)(wizard, "tvwBuiltinReport")
            tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Name = key)
            Dim nextButton = Find(Of Button)(wizard, "cmdCancel")
            nextButton.PerformClick()
            For Each account In accounts
                Find(Of TextBox)(wizard, "txtSpecifyAccountName").Text = account
                Find(Of Button)(wizard, "cmdSpecifyAccountName").PerformClick()
            Next
            If accounts.Length > 0 Then nextButton.PerformClick()
            Find(Of TextBox)(wizard, "txtFolderPath").Text = "\\FS9\Data"
            Find(Of Button)(wizard, "cmdAddFolder").PerformClick()
            Find(Of CheckBox)(wizard, "chkIncludeMembership").Checked = membership
            nextButton.PerformClick()
            Assert.False(info.IsDialogCancelled)
            Dim report As New frmBuiltinReport
            report.BRSelectionInfoObject = info
            report.MdiParent = ProgramMainForm()
            report.Show()
            report.Collect(False)
            Return report
        Finally
            Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", previous)
        End Try
    End Function

    <Fact>
    Public Sub BuiltinFilePermissionReport_ListsTheFileWithItsOwnEntry()
        Dim report = OwnNetworkReport("Report212", "List of permissions for files")
        Assert.Contains("own.txt", Column(report.Grd1, "Folder/File Name"))
        Assert.Contains("File", Column(report.Grd1, "Folder/File Type"))
        report.Close()
    End Sub

    <Fact>
    Public Sub BuiltinEffectiveFilePermissions_ListTheFilesAndFoldersRows()
        Dim report = OwnNetworkReport("Report215", "List of effective permissions for users and groups on files")
        Dim names = Column(report.Grd1, "Folder/File Name")
        Assert.Contains("own.txt", names)
        Assert.Contains("Sub", names)
        Assert.Contains("CORP\alice", Column(report.Grd1, "User/Group Name"))
        report.Close()
    End Sub

    <Fact>
    Public Sub BuiltinEffectiveSpecificFolderPermissions_OnlyTheChosenAccount()
        Dim report = OwnNetworkReport("Report224", "List of effective permissions for specific users and groups on folders", "CORP\alice")
        Assert.Equal({"CORP\alice"}, Column(report.Grd1, "User/Group Name").Where(Function(u) u <> "").Distinct().ToArray())
        ' The root, where alice has no entry of her own, is listed too, with Finance's Modify (one row a right; slapd
        ' serves CORP).
        Dim folders = Column(report.Grd1, "Sub-Folders")
        Assert.Equal({"Data", "Sub"}, folders.Where(Function(f) f <> "").Distinct().ToArray())
        Assert.Contains("Full control", Column(report.Grd1, "Effective Permissions"))
        Assert.Contains("Delete", Column(report.Grd1, "Effective Permissions").Where(Function(r, i) folders(i) = "Data"))
        report.Close()
    End Sub

    ' carol and dave have no entry of their own; BUILTIN\Administrators' Full Control is theirs through FS9's
    ' local group (the WinNT provider's IsMember for carol, netapi32 for dave).
    <Fact>
    Public Sub BuiltinEffectiveSpecificFolderPermissions_RightsThroughTheComputersLocalGroup()
        Dim report = OwnNetworkReport("Report224", "List of effective permissions for specific users and groups on folders", "CORP\carol", "FS9\dave")
        Dim users = Column(report.Grd1, "User/Group Name"), folders = Column(report.Grd1, "Sub-Folders"), rights = Column(report.Grd1, "Effective Permissions")
        Dim seen = Enumerable.Range(0, rights.Count).Where(Function(i) rights(i) = "Full control").Select(Function(i) users(i) & " " & folders(i))
        Assert.Equal({"CORP\carol Data", "CORP\carol Sub", "FS9\dave Data", "FS9\dave Sub"}, seen.OrderBy(Function(x) x).ToArray())
        report.Close()
    End Sub

    ' dave is in FS9's custom local group Editors (netapi32 lists its members), so Sub's row names it as a source.
    <Fact>
    Public Sub BuiltinEffectiveSpecificFolderPermissions_RightsThroughTheComputersCustomLocalGroup()
        Dim report = OwnNetworkReport("Report224", "List of effective permissions for specific users and groups on folders", "FS9\dave")
        Dim folders = Column(report.Grd1, "Sub-Folders"), types = Column(report.Grd1, "Type (Inherited & Explicit)")
        Assert.Equal({"Sub"}, Enumerable.Range(0, types.Count).Where(Function(i) types(i).Contains("Inherited from: FS9\Editors")).Select(Function(i) folders(i)).ToArray())
        report.Close()
    End Sub

    ' Only the chosen accounts, on the folders and on the file with its own entry.
    <Fact>
    Public Sub BuiltinEffectiveSpecificFilePermissions_TheChosenAccountsFilesAndFolders()
        Dim report = OwnNetworkReport("Report225", "List of effective permissions for specific users and groups on files", "CORP\bob", "CORP\Finance")
        Assert.Equal({"CORP\bob", "CORP\Finance"}, Column(report.Grd1, "User/Group Name").Where(Function(u) u <> "").Distinct().ToArray())
        Assert.Equal({"Data", "own.txt", "Sub"}, Column(report.Grd1, "Folder/File Name").Where(Function(f) f <> "").Distinct().ToArray())
        report.Close()
    End Sub

    ' With group membership, FS9's own dave's row on own.txt has FS9's local groups he is in as Member of.
    <Fact>
    Public Sub BuiltinSpecificFilePermissions_MemberOfShowsTheComputersLocalGroups()
        membership = True
        Try
            Dim report = OwnNetworkReport("Report223", "List of permissions for specific users and groups on files", "FS9\dave")
            Assert.Equal({"Administrators" & vbCrLf & "Editors"}, Column(report.Grd1, "Member of").Where(Function(m) m <> "").Select(Function(m) m.Trim()).Distinct().ToArray())
            report.Close()
        Finally
            membership = False
        End Try
    End Sub

    ' In Active Directory mode, Member of holds the chosen account's groups from the directory.
    <Fact>
    Public Sub BuiltinSpecificFolderPermissions_ActiveDirectoryMode_MemberOfShowsTheGroups()
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
        ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.example.local", 0, False, "CORP\Administrator", False, "Connected", "P@ssw0rd", True)
        ADConnectionManager.SaveInTempTable("CORP", "CORP\Administrator", "P@ssw0rd", False)
        membership = True
        Try
            Dim report = OwnNetworkReport("Report222", "List of permissions for specific users and groups on folders", "CORP\bob")
            Dim memberOf = Column(report.Grd1, "Member of")(0)
            Assert.Contains("CN=Finance", memberOf)
            Assert.Contains("CN=Payroll", memberOf)
            report.Close()
        Finally
            membership = False
            ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
        End Try
    End Sub
End Class
