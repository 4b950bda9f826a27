' Tests of 001's standard reports (Reports > Domains, Reports > Shares and Resources) over the network
' stand-in's sample network (CORP: DC01, FS01 with Finance/Public/Home$, WS01), driving the windows as
' a user would: menu item, tree node click, the hosts dialog, the toolbar's Filter, Customize, Export
' and Print/Preview with the dialogs they open.
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports ReportScheduling

Public Class StandardReportTests
    Implements IDisposable

    ''' <summary>
    ''' Shared, so it outlives the per-test instances that xUnit creates. The start-up checks below
    ''' run once per process, and again only when the data folder has gone.
    ''' </summary>
    Private Shared started As Boolean
    ''' <summary>
    ''' Shared as well, so a message box noted by an earlier test is still listed here. A test that
    ''' asserts on a message clears the list first.
    ''' </summary>
    Private Shared ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' Every polling timer that WhenShown starts is kept here so Dispose can stop it. A timer left
    ''' running would go on answering dialogs during the next test.
    ''' </summary>
    Private ReadOnly timers As New List(Of Timer)
    ' The answer to the hosts dialog (all servers of the domain, OK) unless a test gives another.
    Private hostsAnswer As Action(Of Form) = Sub(f) f.AcceptButton.PerformClick()

    ''' <summary>
    ''' The variable's value before the constructor changes it. Dispose puts it back, also after a
    ''' test has pointed it at a missing file mid-run.
    ''' </summary>
    Private ReadOnly networkFile As String = Environment.GetEnvironmentVariable("SECURITY_NETWORK_FILE")
    ''' <summary>
    ''' The enumeration mode before the constructor sets browser enumeration. Dispose restores it,
    ''' also after a test switched to Active Directory mode.
    ''' </summary>
    Private ReadOnly enumerationMode As Integer = ADConnectionManager.EnumerationMode

    ''' <summary>
    ''' Runs before each test. It points the program at the sample network file next to the
    ''' program's assembly and at a temporary printer folder, selects the file database and browser
    ''' enumeration, runs the start-up steps, installs the dialog answerers and shows the main
    ''' window.
    ''' </summary>
    Public Sub New()
        ' CodeBase is a URI; LocalPath turns it into a file path that GetDirectoryName can split.
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", Path.Combine(Path.GetDirectoryName(New Uri(GetType(MainForm).Assembly.CodeBase).LocalPath), "Network", "SampleNetwork.xml"))
        ' PrintPreview_PrintsToThePrinter deletes this folder and then counts the PDF files that
        ' printing leaves in it.
        Environment.SetEnvironmentVariable("PELVERA_PRINTER_FOLDER", Path.Combine(Path.GetTempPath(), "p001b-printer"))
        ' The database and enumeration choices are set before StartupHelpers.Initialize and before
        ' any report window opens.
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
        ' The program's own start (MyApplication_Startup), without the splash: again when another
        ' test has removed the shared data folder, its last step for each test.
        If Not started OrElse Not IO.File.Exists(mGlob.CurrentPath("ARKInfo.src", True)) Then
            ' Set before the checks, so the folder test alone decides whether they run again.
            started = True
            ' Export is where Export_WritesTheReportFile looks for the written HTML file.
            Directory.CreateDirectory(mGlob.CurrentPath("Export", True))
            Directory.CreateDirectory(mGlob.CurrentPath("Settings", True))
            ' A failed DLL check makes this test fail already while it is being constructed.
            Assert.True(StartupHelpers.CheckRequiredDlls())
            StartupHelpers.CheckMDAC()
        End If
        ' Runs for every test, unlike the one-time checks above.
        StartupHelpers.Initialize()
        DatabaseHelper.TreeLastRefreshed = DateAdd(DateInterval.Day, -1, Now)
        ' The answerers are installed before Main.Show, so the timer is already polling when the
        ' main window opens its start-up wizard.
        AnswerDialogs()
        ' The default instance stays alive across tests, so it is shown only the first time.
        If Not Main.Visible Then Main.Show()
    End Sub

    ''' <summary>
    ''' Cleanup after each test. It stops the timers first, so none acts on the windows being closed
    ''' or on the next test's dialogs. Then it closes the report windows, restores the environment
    ''' and mode, and empties the stored tables.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each t As Timer In timers
            t.Stop()
        Next
        ' MdiChildren returns an array, so closing children inside the loop does not change the
        ' sequence being walked.
        For Each child As Form In Main.MdiChildren
            child.Close()
        Next
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", networkFile)
        ADConnectionManager.EnumerationMode = enumerationMode
        ' Saved filters and views would narrow the next test's report, a stored collection skip its hosts dialog.
        Run("ARKInfo.src", "DELETE FROM tblFilter; DELETE FROM tblCustomView")
        ' Stored status rows of the domain and resource stores are cleared, so the next report
        ' collects again through its hosts dialog.
        Run("ArkDom.ark", "DELETE FROM tblStatus")
        Run("ARKResource.ark", "DELETE FROM tblStatus")
    End Sub

    ''' <summary>
    ''' Runs SQL against a SQLite store in the program's data folder. It returns at once when the
    ''' file is absent, so opening the connection never creates an empty store.
    ''' </summary>
    Private Shared Sub Run(ByVal store As String, ByVal sql As String)
        If Not IO.File.Exists(mGlob.CurrentPath(store, True)) Then Return
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & mGlob.CurrentPath(store, True))
            cn.Open()
            Using cmd As New Mono.Data.Sqlite.SqliteCommand(sql, cn)
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Mono.Data.Sqlite.SqliteException
                    ' A store this test did not fill holds nothing to clear.
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>The main window, the default instance the program's code names MainForm.</summary>
    Private Shared ReadOnly Property Main As MainForm
        Get
            ' My.Forms is a non-public shared property of the program's My.MyProject type. Reading
            ' it through reflection yields the same object the program's own code uses for default
            ' form instances.
            Dim forms As Object = GetType(MainForm).Assembly.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
            ' Reading the collection's MainForm property returns the default instance, creating it
            ' on the first read and returning that same form afterwards.
            Return CType(forms.GetType().GetProperty("MainForm").GetValue(forms), MainForm)
        End Get
    End Property

    ''' <summary>Acts on the first form that fits once it is shown (a modal dialog the program opens), or on every one.</summary>
    Private Sub WhenShown(ByVal fits As Func(Of Form, Boolean), ByVal action As Action(Of Form), Optional ByVal everyOne As Boolean = False)
        ' A Windows Forms timer ticks through the message loop, which keeps running inside a modal
        ' dialog. The action can therefore run while the program's ShowDialog call is still
        ' blocked.
        Dim timer As New Timer With {.Interval = 100}
        ' Forms already handled, so a form that stays visible is not acted on twice when everyOne
        ' is set.
        Dim done As New List(Of Form)
        AddHandler timer.Tick, Sub()
                                   ' A snapshot is taken because the action may close or open
                                   ' forms and so change OpenForms during the loop.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                       If f.Visible AndAlso Not done.Contains(f) AndAlso fits(f) Then
                                           done.Add(f)
                                           ' A one-shot watcher stops before its action runs. If
                                           ' the action opens a nested modal dialog whose loop
                                           ' keeps ticking, the same watcher does not fire again.
                                           If Not everyOne Then timer.Stop()
                                           action(f)
                                       End If
                                   Next
                               End Sub
        ' Registered so Dispose can stop it; a one-shot watcher whose form never appears would
        ' otherwise keep polling.
        timers.Add(timer)
        timer.Start()
    End Sub

    ''' <summary>The configuration wizard of the main window's start, the hosts dialog (all servers of the domain), message boxes (noted).</summary>
    Private Sub AnswerDialogs()
        ' The start-up wizard is closed each time it appears, without any choice being made.
        WhenShown(Function(f) f.Name = "frmStartupWizard", Sub(f) f.Close(), True)
        ' The hostsAnswer field is read when the dialog appears, not when the watcher is
        ' installed. A test that assigns it before clicking a node changes the answer for that
        ' click.
        WhenShown(Function(f) f.Name = "frmSelectHosts", Sub(f) hostsAnswer(f), True)
        ' The message box form is matched by its type name. Its text is read from the private
        ' msgbox_text field when that field exists, else the window caption is noted instead.
        WhenShown(Function(f) f.GetType().Name = "MessageBoxForm",
                  Sub(f)
                      Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                      messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                      f.Close()
                  End Sub, True)
    End Sub

    ''' <summary>
    ''' Controls.Find searches all descendants and the first match is taken. A name with no match
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal owner As Control, ByVal name As String) As T
        Return CType(owner.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>A click on a tree node (raises NodeMouseClick as the mouse does).</summary>
    Private Shared Sub ClickNode(ByVal node As TreeNode)
        ' OnNodeMouseClick is protected, hence reflection. It raises NodeMouseClick for a single
        ' left click at point 0,0 on the given node.
        GetType(TreeView).GetMethod("OnNodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(node.TreeView, {New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
    End Sub

    ''' <summary>Activated, which bare Xvfb (no window manager) never raises.</summary>
    Private Shared Sub Activate(ByVal f As Form)
        ' OnActivated is protected; invoking it runs the form's Activated handlers with empty
        ' arguments.
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Throws InvalidOperationException when no column has the header. A null cell becomes ""
    ''' through the &amp; "" concatenation.
    ''' </summary>
    Private Shared Function Column(ByVal grid As DataGridView, ByVal header As String) As List(Of String)
        Dim index As Integer = grid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.HeaderText = header).Index
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(index).Value & "")).ToList()
    End Function

    ''' <summary>Reports > Domains (Ctrl+D), then a click on domain CORP: its shares report.</summary>
    Private Shared Function OpenDomainsReport() As DomainsForm
        ' The menu handler is called directly, with the menu item as sender.
        Main.MnuNewDomains_Click(Main.MnuNewDomains, EventArgs.Empty)
        ' Last picks the window just opened when a test opens several reports.
        Dim report As DomainsForm = Main.MdiChildren.OfType(Of DomainsForm)().Last()
        ' Nodes("CORP") looks a child up by its Name key. The click opens the hosts dialog,
        ' answered through hostsAnswer, and then the report collects.
        ClickNode(report.tvwEnterprise.Nodes(0).Nodes("CORP"))
        Return report
    End Function

    <Fact>
    Public Sub DomainsReport_ShowsTheSharesOfTheClickedDomain()
        Main.MnuNewDomains_Click(Main.MnuNewDomains, EventArgs.Empty)
        Dim report As DomainsForm = Main.MdiChildren.OfType(Of DomainsForm)().Last()
        Dim root As TreeNode = report.tvwEnterprise.Nodes(0)
        Assert.Equal({"CORP", "LAB"}, root.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        ' The root ("Enterprise - DOMAINS") is no domain: no report for it.
        Assert.Equal(0, report.Grd1.ColumnCount)

        ClickNode(root.Nodes("CORP"))
        Assert.Equal("Domains - Shares (CORP)", report.Text)
        ' Distinct and sorted because a share may appear in several rows.
        Assert.Equal({"Finance", "Home$", "NETLOGON", "Public"}, Column(report.Grd1, "Share Name").Distinct().OrderBy(Function(s) s).ToArray())
        Assert.Contains("\\FS01", Column(report.Grd1, "Host Name"))
    End Sub

    <Fact>
    Public Sub DomainsReport_HostsDialog_SelectedServersNeedsOne_CancelCollectsNothing()
        Main.MnuNewDomains_Click(Main.MnuNewDomains, EventArgs.Empty)
        Dim report As DomainsForm = Main.MdiChildren.OfType(Of DomainsForm)().Last()
        ' Cleared, so only the message boxes of this test are checked.
        messages.Clear()
        hostsAnswer = Sub(f)
                          CType(f, frmSelectHosts).optSelected.Checked = True
                          f.AcceptButton.PerformClick()
                          ' OK with no server chosen leaves the dialog open; it is then closed
                          ' with Cancel.
                          Assert.True(f.Visible)
                          f.CancelButton.PerformClick()
                      End Sub
        ClickNode(report.tvwEnterprise.Nodes(0).Nodes("LAB"))

        Assert.Contains("Select at least one server.", messages)
        ' A cancelled hosts dialog leaves the report marked cancelled, with no rows.
        Assert.True(report.IsCancelled)
        Assert.Equal(0, report.Grd1.RowCount)
    End Sub

    <Fact>
    Public Sub DomainsReport_SelectedServers_ReportsOnlyThoseServers()
        Main.MnuNewDomains_Click(Main.MnuNewDomains, EventArgs.Empty)
        Dim report As DomainsForm = Main.MdiChildren.OfType(Of DomainsForm)().Last()
        hostsAnswer = Sub(f)
                          Dim hosts As frmSelectHosts = CType(f, frmSelectHosts)
                          hosts.optSelected.Checked = True
                          ' Select...: the computers of CORP, FS01 ticked by a click.
                          WhenShown(Function(c) c.Name = "frmChooseComputers",
                                    Sub(c)
                                        ' Single throws unless exactly one top-level node of the
                                        ' chooser is named FS01.
                                        ClickNode(CType(c, ChooseComputersForm).tvwEnterprise.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "FS01"))
                                        Find(Of Button)(c, "cbnOK").PerformClick()
                                    End Sub)
                          hosts.cmdSelect.PerformClick()
                          ' After the chooser's OK, FS01 is the only entry in the selected-servers
                          ' list.
                          Assert.Equal({"FS01"}, hosts.lstFavourites.Items.Cast(Of String)().ToArray())
                          f.AcceptButton.PerformClick()
                      End Sub
        ClickNode(report.tvwEnterprise.Nodes(0).Nodes("CORP"))

        ' With only FS01 selected, every row's host is \\FS01.
        Assert.Equal({"\\FS01"}, Column(report.Grd1, "Host Name").Distinct().ToArray())
    End Sub

    <Fact>
    Public Sub ResourcesReport_ShowsTheSharesOfTheClickedHost()
        Main.MnuNewResources_Click(Main.MnuNewResources, EventArgs.Empty)
        Dim report As ResourcesForm = Main.MdiChildren.OfType(Of ResourcesForm)().Last()
        Dim domain As TreeNode = report.tvwEnterprise.Nodes(0).Nodes("CORP")
        ' The host names are read only after the domain node has been expanded.
        domain.Expand()
        Assert.Equal({"DC01", "FS01", "WS01"}, domain.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        ' A domain of this tree is no host: no report for it.
        ClickNode(domain)
        Assert.Equal(0, report.Grd1.ColumnCount)

        ClickNode(domain.Nodes("FS01"))
        Assert.Equal("Shares and Resources - Shares (FS01)", report.Text)
        ' FS01's own shares, sorted, without NETLOGON, which the domains report also lists.
        Assert.Equal({"Finance", "Home$", "Public"}, Column(report.Grd1, "Share Name").Distinct().OrderBy(Function(s) s).ToArray())
        Assert.Contains("Finance department", Column(report.Grd1, "Comment"))
    End Sub

    ''' <summary>Standard > Shares and Resources, CORP\FS01, its Folders tab: the shares dialog given to that action, then OK.</summary>
    Private Function OpenFoldersOfFS01(ByVal inDialog As Action(Of Form)) As ResourcesForm
        Main.MnuNewResources_Click(Main.MnuNewResources, EventArgs.Empty)
        Dim report As ResourcesForm = Main.MdiChildren.OfType(Of ResourcesForm)().Last()
        report.tvwEnterprise.Nodes(0).Nodes("CORP").Expand()
        ClickNode(report.tvwEnterprise.Nodes(0).Nodes("CORP").Nodes("FS01"))
        ' The dialog watcher is registered before the tab change, because selecting the Folders
        ' tab opens the dialog modally.
        WhenShown(Function(f) f.Name = "frmFolder",
                  Sub(f)
                      ' Activated is raised by hand before the test's action. The action then
                      ' works on a dialog that has already listed the shares.
                      Activate(f)
                      inDialog(f)
                      ' OK is pressed after every action, the empty one included.
                      Find(Of Button)(f, "cmdOK").PerformClick()
                  End Sub)
        ' Returns only once the dialog has been closed, so callers can read the grid straight
        ' away.
        report.tabMode.SelectedTab = report.tabMode.TabPages("folders")
        Return report
    End Function

    ''' <summary>The network file gone once the dialog has listed the shares, so the collection fails: no empty folders table is shown as if collected.</summary>
    <Fact>
    Public Sub ResourcesReport_CollectionFails_ShowsNoReport()
        ' The path is changed while the dialog is open, after the shares were listed and before OK
        ' starts the collection; Dispose restores it.
        Dim report = OpenFoldersOfFS01(Sub(f) Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", Path.Combine(Path.GetTempPath(), "missing.xml")))
        Assert.Equal(0, report.Grd1.ColumnCount)
    End Sub

    <Fact>
    Public Sub ResourcesReport_FoldersTab_ListsTheFoldersOfTheHostsShares()
        Dim report = OpenFoldersOfFS01(Sub(f)
                                       End Sub)
        ' The data handler records which report tab its last collection was for.
        Assert.Equal("Resources-Folders", StartupHelpers.GObj_DataHandler.GStr_Tab)
        ' On failure, the message lists the grid's column headers.
        Assert.True(report.Grd1.RowCount > 0, String.Join(",", report.Grd1.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText)))
    End Sub

    ''' <summary>The Folders tab's share dialog: the arrow keys moved through the shares, then a share clicked with the mouse: it is ticked.</summary>
    <Fact>
    Public Sub FoldersShareDialog_ShareClickedAfterTheArrowKeys_IsTicked()
        Dim ticked As String = Nothing
        OpenFoldersOfFS01(Sub(f)
                              Dim shares = Find(Of TreeView)(f, "tvwShares")
                              ' Down is sent through the protected OnKeyDown before the mouse
                              ' click, so the click follows a move with the arrow keys.
                              GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(shares, {New KeyEventArgs(Keys.Down)})
                              ClickNode(shares.Nodes(0))
                              ' Read inside the action, before OK closes the dialog. "checkednew"
                              ' is the image key of a ticked share.
                              ticked = shares.Nodes(0).ImageKey
                          End Sub)
        Assert.Equal("checkednew", ticked)
    End Sub

    <Fact>
    Public Sub Filter_KeepsOnlyTheRowsOfItsCondition()
        Dim report As DomainsForm = OpenDomainsReport()
        ' Registered before the toolbar click, because Filter opens its dialog modally.
        WhenShown(Function(f) f.Name = "frmFilter",
                  Sub(f)
                      Activate(f)
                      Find(Of ComboBox)(f, "cbField").Text = "[Share Name]"
                      Find(Of ComboBox)(f, "cbOperator").Text = "="
                      Find(Of ComboBox)(f, "cbValues").Text = "Finance"
                      ' The condition is added to the filter before OK applies it.
                      Find(Of Button)(f, "cbnAdd0").PerformClick()
                      Find(Of Button)(f, "cbnOk").PerformClick()
                  End Sub)
        report.filter.PerformClick()

        Assert.Equal({"Finance"}, Column(report.Grd1, "Share Name").Distinct().ToArray())
        ' The report's Tag gains "F" once a filter is applied.
        Assert.Contains("F", CStr(report.Tag))
        Assert.Equal("Filtered : Yes", report.lblFiltered.Text)

        ' Cleared again (the saved condition is loaded first): every share is back.
        WhenShown(Function(f) f.Name = "frmFilter",
                  Sub(f)
                      Activate(f)
                      CType(f, FilterForm).clear.PerformClick()
                      Find(Of Button)(f, "cbnOk").PerformClick()
                  End Sub)
        report.filter.PerformClick()
        ' Four distinct shares again, as in the unfiltered domains report.
        Assert.Equal(4, Column(report.Grd1, "Share Name").Distinct().Count())
    End Sub

    <Fact>
    Public Sub Filter_WithUnbalancedBrackets_IsRefusedAndNotSaved()
        Dim report As DomainsForm = OpenDomainsReport()
        ' Row count before the refused filter, compared afterwards.
        Dim rows As Integer = report.Grd1.RowCount
        messages.Clear()
        WhenShown(Function(f) f.Name = "frmFilter",
                  Sub(f)
                      Activate(f)
                      Find(Of ComboBox)(f, "cbField").Text = "[Share Name]"
                      Find(Of Button)(f, "cbnAdd0").PerformClick()
                      ' Opens a bracket that is never closed, which makes the expression
                      ' unbalanced.
                      CType(f, FilterForm).open.PerformClick()
                      Find(Of Button)(f, "cbnOk").PerformClick()
                      ' The refused OK leaves the dialog open, and Cancel then closes it without
                      ' saving.
                      Assert.True(f.Visible)
                      Find(Of Button)(f, "cbnCancel").PerformClick()
                  End Sub)
        report.filter.PerformClick()

        Assert.Contains("Missing brackets'()' in the expression", messages)
        Assert.Equal(rows, report.Grd1.RowCount)
    End Sub

    <Fact>
    Public Sub CustomView_HidesTheUncheckedColumn()
        Dim report As DomainsForm = OpenDomainsReport()
        Assert.Contains("Comment", report.Grd1.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText))
        WhenShown(Function(f) f.Name = "frmCustomView",
                  Sub(f)
                      Dim fields As CheckedListBox = Find(Of CheckedListBox)(f, "LstFields")
                      ' The item is found by its text and unchecked.
                      fields.SetItemChecked(fields.Items.IndexOf("Comment"), False)
                      Find(Of Button)(f, "CmdOk").PerformClick()
                  End Sub)
        report.customize.PerformClick()

        Dim headers = report.Grd1.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToList()
        Assert.DoesNotContain("Comment", headers)
        Assert.Contains("Share Name", headers)
        ' The report's Tag gains "V" once a custom view is applied.
        Assert.Contains("V", CStr(report.Tag))

        ' All columns checked again: the saved view is removed.
        WhenShown(Function(f) f.Name = "frmCustomView",
                  Sub(f)
                      ' Select all checks every column again before OK.
                      Find(Of Button)(f, "CmdSelectAll").PerformClick()
                      Find(Of Button)(f, "CmdOk").PerformClick()
                  End Sub)
        report.customize.PerformClick()
        Assert.Contains("Comment", report.Grd1.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText))
    End Sub

    <Fact>
    Public Sub Export_WritesTheReportFile()
        Dim report As DomainsForm = OpenDomainsReport()
        ' The file name is the report title plus .html, in the Export folder made by the
        ' constructor.
        Dim file As String = Path.Combine(mGlob.CurrentPath("Export", True), "Domains - Shares.html")
        ' Deleted beforehand, so reading it proves this export wrote it.
        If IO.File.Exists(file) Then IO.File.Delete(file)
        ' The export dialog is matched by its caption and confirmed through its AcceptButton.
        WhenShown(Function(f) f.Text = "Export Domains - Shares", Sub(f) f.AcceptButton.PerformClick())
        report.export.PerformClick()

        Dim html As String = IO.File.ReadAllText(file)
        Assert.Contains("Domains - Shares", html)
        Assert.Contains("<td>Finance department</td>", html)
    End Sub

    <Fact>
    Public Sub PrintPreview_PrintsToThePrinter()
        Dim report As DomainsForm = OpenDomainsReport()
        Dim printer As String = Environment.GetEnvironmentVariable("PELVERA_PRINTER_FOLDER")
        ' Removed first, so the single PDF found below is this test's.
        If Directory.Exists(printer) Then Directory.Delete(printer, True)
        WhenShown(Function(f) f.GetType().Name = "ViewerWindow",
                  Sub(f)
                      ' The viewer's Print button sits in its only FlowLayoutPanel. The viewer is
                      ' closed after printing, so that the preview click returns.
                      f.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().First(Function(b) b.Text = "Print").PerformClick()
                      f.Close()
                  End Sub)
        report.preview.PerformClick()

        ' Subfolders are searched too; exactly one PDF named after the report must exist.
        Assert.Single(Directory.GetFiles(printer, "Domains - Shares_*.pdf", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub StatusLine_ShowsTheReportsDateStatusAndFilter()
        Dim report As DomainsForm = OpenDomainsReport()
        Assert.Contains(Today.Year.ToString(), report.ReportDate)
        ' The status label is the prefix followed by the same ReportDate string.
        Assert.Equal("Generated on : " & report.ReportDate, report.lblGenerate.Text)
        Assert.Equal("Status: Success", report.lblDcStatus.Text)
        Assert.Equal("Filtered : No", report.lblFiltered.Text)
    End Sub

    ' Find with the pattern on a new Domains report: the values of the cells it marks.
    Private Function FindMarked(ByVal pattern As String) As List(Of String)
        ' A fresh report for each call. The find progress dialog is activated when it appears, and
        ' the marked cells are the ones with a yellow back colour.
        Dim report As DomainsForm = OpenDomainsReport()
        WhenShown(Function(f) f.Name = "frmFindProgressDialog", Sub(f) Activate(f))
        report.txtFind.Text = pattern
        report.FindButtonItem.PerformClick()
        ' Every cell of every row is flattened and the yellow ones kept. A cell that matched twice
        ' still counts once.
        Return report.Grd1.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)()).Where(Function(c) c.Style.BackColor = Drawing.Color.Yellow).Select(Function(c) CStr(c.Value)).ToList()
    End Function

    <Fact>
    Public Sub Find_MarksTheMatchingCellsAndCountsThem()
        messages.Clear()
        Dim marked = FindMarked("finance")
        Assert.Contains("Finance", marked)
        Assert.Contains("Finance department", marked)
        ' The expected message carries the marked count. For example, three yellow cells expect "3
        ' occurrence(s) of ""finance"" found...". The lower-case pattern matching "Finance" shows
        ' the search ignores case.
        Assert.Contains(marked.Count & " occurrence(s) of ""finance"" found. Scroll down to view other occurrence(s), if any.", messages)
    End Sub

    ' A pattern that begins and ends with the same piece finds the cells that begin and end with it.
    <Fact>
    Public Sub Find_PatternWithTheSameFirstAndLastPiece_MarksTheCell()
        ' "n*n" has "n" as both its first and last piece, and NETLOGON begins and ends with that
        ' letter.
        Assert.Contains("NETLOGON", FindMarked("n*n"))
    End Sub

    ' A piece repeated around a "*" is looked for again after its first occurrence.
    <Fact>
    Public Sub Find_PatternRepeatingAPiece_MarksTheCellThatHoldsItTwice()
        ' "Finance" holds "n" twice, so the second "n" of the pattern must be found after the
        ' first one.
        Assert.Contains("Finance", FindMarked("*n*n*"))
    End Sub

    <Fact>
    Public Sub Email_OpensTheMailDialogForTheReport()
        Dim report As DomainsForm = OpenDomainsReport()
        Dim subject As String = Nothing
        WhenShown(Function(f) f.Text = "E-mail Report",
                  Sub(f)
                      ' The subject is taken as the first text box that is not empty.
                      subject = f.Controls.OfType(Of TextBox)().First(Function(t) t.Text <> "").Text
                      ' Cancel closes the mail dialog without sending anything.
                      f.CancelButton.PerformClick()
                  End Sub)
        report.email.PerformClick()
        Assert.Equal("Domains - Shares", subject)
    End Sub

    ' Built-in > Shares and Resources > List of Shares / with permissions, as the main window opens them:
    ' the wizard with FS01 ticked under "Select Domain/Server", then the report collects.
    <Fact>
    Public Sub BuiltinShareReports_SelectedServer_ListTheServersShares()
        ' The same wizard steps and checks run for both report keys.
        For Each key As String In {"Report16", "Report17"}
            ' IsDialogCancelled starts as True, so the later assert shows that the wizard reset
            ' it.
            Dim info As New NTFSAUDITOR.BuiltinReportSelectionInfo With {.ReportCategory = "Shares and Resources", .IsDialogCancelled = True}
            Dim wizard As New NTFSAUDITOR.frmBRWizard
            wizard.BRSelectionInfoObject = info
            wizard.Show()
            ' The report node is looked up by its key under the tree's first root node.
            wizard.tvwBuiltinReports.SelectedNode = wizard.tvwBuiltinReports.Nodes(0).Nodes(key)
            wizard.cmdCancel.PerformClick()
            wizard.optDomServers1.Checked = True
            wizard.tvwDomServers.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP").Expand()
            ' Find with True searches the whole tree. Single requires exactly one node keyed
            ' "DCORP\FS01".
            wizard.tvwDomServers.Nodes.Find("DCORP\FS01", True).Single().Checked = True
            wizard.cmdCancel.PerformClick()
            wizard.cmdCancel.PerformClick()
            Assert.False(info.IsDialogCancelled)

            ' The progress dialog that appears during Collect is activated when shown.
            WhenShown(Function(f) f.Name = "frmProgressDialog", Sub(f) Activate(f))
            Dim report As New NTFSAUDITOR.frmBuiltinReport
            report.BRSelectionInfoObject = info
            ' As an MDI child of the main window, this report is closed by Dispose with the
            ' others.
            report.MdiParent = Main
            report.Show()
            ' Collect has returned before the grid is read.
            report.Collect()
            Assert.Equal({"Finance", "Home$", "Public"}, Column(report.Grd1, "Share Name").Distinct().OrderBy(Function(s) s).ToArray())
        Next
    End Sub

    ' Tools > Configuration Settings > E-mail on the local store, OK: a report's E-mail dialog opens with them.
    <Fact>
    Public Sub EmailSettings_SavedInConfiguration_FillTheReportsMailDialog()
        ' The settings dialog opens on its e-mail node.
        Dim dlg As New NTFSAUDITOR.frmConfigurationSettings With {.ToSelectNodeTag = NTFSAUDITOR.frmConfigurationSettings.EMAIL_NODE}
        ' The watcher fits this dialog only once it is enabled, and only then fills the fields and
        ' presses OK.
        WhenShown(Function(f) f Is dlg AndAlso dlg.Enabled,
                  Sub(f)
                      dlg.SmtpServerTextBox.Text = "mail.corp.example.local"
                      dlg.FromAddressTextBox.Text = "auditor@corp.example.local"
                      dlg.OkButton.PerformClick()
                  End Sub)
        ' ShowDialog blocks until the watcher's OK closes it.
        dlg.ShowDialog()
        Dim report As DomainsForm = OpenDomainsReport()
        Dim shown As New List(Of String)
        WhenShown(Function(f) f.Text = "E-mail Report",
                  Sub(f)
                      ' All text boxes of the mail dialog are collected, so the check does not
                      ' depend on which box holds which value.
                      shown.AddRange(f.Controls.OfType(Of TextBox)().Select(Function(t) t.Text))
                      f.CancelButton.PerformClick()
                  End Sub)
        report.email.PerformClick()
        Assert.Contains("mail.corp.example.local", shown)
        Assert.Contains("auditor@corp.example.local", shown)
    End Sub

    ' A computer scan profile of the Scan Profiles Manager (F9) chosen in the Domains report's hosts dialog.
    <Fact>
    Public Sub DomainsReport_ScanProfile_ReportsOnlyTheProfilesComputers()
        ' Six hex digits of a new GUID make the name unique. A profile left by an earlier run
        ' cannot then be the one FindStringExact picks.
        Dim name As String = "FS01 only " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim opened As New List(Of Form)
        ' The profile form watcher is registered inside the manager's action, before cmdNew opens
        ' that form.
        WhenShown(Function(f) f.Name = "frmScanProfileMgr",
                  Sub(manager)
                      WhenShown(Function(f) f.Name = "frmScanProfile",
                                Sub(form)
                                    Find(Of TextBox)(form, "txtProfileName").Text = name
                                    Find(Of RadioButton)(form, "_optProfileType_0").Checked = True
                                    Find(Of TextBox)(form, "txtComputer").Text = "CORP\FS01"
                                    ' The computer is added to the profile's list before OK saves
                                    ' the profile.
                                    Find(Of Button)(form, "cmdAdd").PerformClick()
                                    Find(Of Button)(form, "cmdOk").PerformClick()
                                    opened.Add(form)
                                End Sub)
                      Find(Of Button)(manager, "cmdNew").PerformClick()
                      ' The manager is closed once the new profile exists.
                      manager.Close()
                      opened.Add(manager)
                  End Sub)
        Main.ToolStripMenuItem1.PerformClick()
        ' Both forms are disposed only after the menu click has returned, when neither is still in
        ' use.
        opened.ForEach(Sub(f) f.Dispose())
        hostsAnswer = Sub(f)
                          CType(f, frmSelectHosts).optProfile.Checked = True
                          ' FindStringExact returns -1 when the name is missing, which leaves no
                          ' profile selected.
                          CType(f, frmSelectHosts).cboProfiles.SelectedIndex = CType(f, frmSelectHosts).cboProfiles.FindStringExact(name)
                          f.AcceptButton.PerformClick()
                      End Sub
        Assert.Equal({"\\FS01"}, Column(OpenDomainsReport().Grd1, "Host Name").Distinct().ToArray())
    End Sub

    ' In Active Directory mode (slapd, CORP's credentials given) the Shares and Resources tree lists the directory's computers in its groups.
    <Fact>
    Public Sub ResourcesTree_ActiveDirectoryMode_ListsTheDirectorysComputersInItsGroups()
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
        ' The connection entry and the session credentials for CORP are stored before the tree is
        ' opened.
        ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.example.local", 0, False, "CORP\Administrator", False, "Connected", "P@ssw0rd", True)
        ADConnectionManager.SaveInTempTable("CORP", "CORP\Administrator", "P@ssw0rd", False)
        Main.MnuNewResources_Click(Main.MnuNewResources, EventArgs.Empty)
        Dim domain As TreeNode = Main.MdiChildren.OfType(Of ResourcesForm)().Last().tvwEnterprise.Nodes(0).Nodes("CORP")
        domain.Expand()
        ' Maps each group's text to its sorted host names; a repeated group text would make
        ' ToDictionary throw.
        Dim groups = domain.Nodes.Cast(Of TreeNode)().ToDictionary(Function(g) g.Text, Function(g) g.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(n) n).ToArray())
        Assert.Equal({"DC01"}, groups("Domain Controllers"))
        Assert.Equal({"FS01", "WS01"}, groups("Servers/Workstations"))
        ' A group is no host: no report for it.
        ClickNode(domain.Nodes(0))
        ' The report window is looked up again after the click.
        Assert.Equal(0, Main.MdiChildren.OfType(Of ResourcesForm)().Last().Grd1.ColumnCount)
    End Sub

End Class
