' Tests of part 001's Configuration Settings, the wizards' account picker and Archive Manager > Compare, driven as a user would:
' the dialogs' controls set and their buttons clicked, while the program's modal dialogs wait.
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports ReportScheduling
Imports NTFSAUDITOR

Public Class ConfigArchiveTests
    Implements IDisposable

    Private ReadOnly unique As String = "p001e-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), unique)
    Private ReadOnly settingsFile As String = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
    Private ReadOnly savedSettings As String
    Private ReadOnly exportSettingsFile As String = mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True) ' the archived reports the schedule runner lists
    Private ReadOnly savedExportSettings As String

    Shared Sub New()
        ' The class's own data folder, before any path is read: a settings file left in the machine's
        ' folder by other runs (without the EnumMode column) cannot be updated by the dialog.
        Environment.SetEnvironmentVariable("SECURITY_COMMON_APPDATA", Path.Combine(Path.GetTempPath(), "p001e-data-" & Guid.NewGuid().ToString("N")))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "p001e-profile-" & Guid.NewGuid().ToString("N"))) ' stored credentials
    End Sub

    Public Sub New()
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(mGlob.CurrentPath("Settings", True)) ' as the program's start makes it
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        If System.IO.File.Exists(settingsFile) Then savedSettings = System.IO.File.ReadAllText(settingsFile)
        If System.IO.File.Exists(exportSettingsFile) Then savedExportSettings = System.IO.File.ReadAllText(exportSettingsFile)
        ' The archive history store, as the program's start makes it.
        Dim handler As New DataHandler With {.GStr_Path = mGlob.CurrentPath("", True)}
        handler.CheckDb("Archive")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Execute("DELETE FROM tblArchiveHistory WHERE [Archive Name] = @p", unique)
        If savedSettings IsNot Nothing Then System.IO.File.WriteAllText(settingsFile, savedSettings) Else System.IO.File.Delete(settingsFile)
        If savedExportSettings IsNot Nothing Then System.IO.File.WriteAllText(exportSettingsFile, savedExportSettings) Else System.IO.File.Delete(exportSettingsFile)
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        Directory.Delete(folder, True)
    End Sub

    Private Shared Function Execute(ByVal sql As String, ParamArray values() As Object) As Object
        Using cn As New SqliteConnection("Data Source=" & mGlob.CurrentPath("Archive.src", True).Replace("\", "/"))
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & If(i = 0, "", CStr(i)), values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>An archive as the scheduled archive task leaves it: the report's CSV in a time-stamped folder, a row in tblArchiveHistory.</summary>
    Private Function MakeArchive(ByVal stamp As String, ByVal publicPermission As String) As String
        Dim archiveFolder As String = Path.Combine(folder, stamp)
        Directory.CreateDirectory(archiveFolder)
        System.IO.File.WriteAllLines(Path.Combine(archiveFolder, "CORP-Domains-Shares.csv"), {
            """Host Name"",""Share Name"",""Path"",""User Name"",""Security"",""Maximum Uses"",""Comment""",
            """\\FS01"",""Finance"",""D:\Shares\Finance"",""CORP\Finance"",""Change"",""25"",""Finance department""",
            """\\FS01"",""Public"",""D:\Shares\Public"",""BUILTIN\Administrators"",""Full Control"",""Unlimited"",""Everyone may read""",
            """\\FS01"",""Public"",""D:\Shares\Public"",""Everyone"",""" & publicPermission & """,""Unlimited"",""Everyone may read"""})
        Execute("INSERT INTO tblArchiveHistory ([Archive Name], ServerReportName, ExportPath, ReportName, ReportCategory, [Exported Date], [Source Name]) VALUES (@p, 'CORP-Domains-Shares', @p1, 'Domains-Shares', 'Domain reports', @p2, 'CORP')",
                unique, archiveFolder, "Tuesday, 15 December 2026  " & stamp.Substring(11))
        Return archiveFolder
    End Function

    ' Acts on the first shown form that fits, from a timer, while the program's modal dialog waits.
    Friend Shared Sub WhenShown(ByVal fits As Func(Of Form, Boolean), ByVal action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o.Visible AndAlso fits(o))
                                   If f IsNot Nothing Then
                                       timer.Stop()
                                       action(f)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Closes the next message box and keeps its text (with a dialog given, only one shown while that dialog is open).</summary>
    Private Shared Sub CloseMessageBox(ByVal shown As List(Of String), Optional ByVal dialog As Form = Nothing)
        WhenShown(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso (dialog Is Nothing OrElse dialog.Visible),
                  Sub(f)
                      ' Mono's message box draws its text; the form keeps it in a field.
                      shown.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)))
                      f.Close()
                  End Sub)
    End Sub

    Private Function ArchiveNode(ByVal tree As TreeView) As TreeNode
        Return tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = unique)
    End Function

    ''' <summary>Archive Manager > Compare, "By Date": the first archive as reference against the compared archives at the given places of
    ''' the compared list, then Finish: with an export folder, "Export compared results" to it, else the results are shown.
    ''' Returns the export folder the wizard offered.</summary>
    Private Function CompareByDate(ByVal exportFolder As String, ByVal ParamArray compared As Integer()) As String
        Dim offered As String = ""
        Dim wizard As New frmArchiveComparisonwizard
        WhenShown(Function(f) f Is wizard AndAlso wizard.trvRefNameSelByArchives.Nodes.Count > 0,
                  Sub(w)
                      offered = wizard.txtExportpath.Text
                      wizard.cmdNext.PerformClick() ' "Next >>"
                      ' The archive clicked in the reference tree (its NodeMouseClick handler's call).
                      wizard.trvRefNameSelByArchives.SelectedNode = ArchiveNode(wizard.trvRefNameSelByArchives)
                      wizard.LoadArchiveTimeDetailsByGroup(wizard.lstRefArchiveNameSelectionByArchives, unique)
                      wizard.lstRefArchiveNameSelectionByArchives.Items(0).Checked = True
                      wizard.cmdNext.PerformClick()
                      wizard.trvArchiveNameCompSelByArchives.SelectedNode = ArchiveNode(wizard.trvArchiveNameCompSelByArchives)
                      wizard.LoadArchiveTimeDetailsByGroup(wizard.lstvArchiveNameCompSelByArchives, unique)
                      For Each item As Integer In compared
                          wizard.lstvArchiveNameCompSelByArchives.Items(item).Checked = True
                      Next
                      wizard.cmdNext.PerformClick()
                      If exportFolder IsNot Nothing Then
                          wizard.optExportresults.Checked = True
                          wizard.txtExportpath.Text = exportFolder
                      End If
                      wizard.cmdNext.PerformClick()
                      wizard.cmdFinish.PerformClick() ' "Finish"
                  End Sub)
        wizard.ShowDialog()
        Return offered
    End Function

    ''' <summary>Archive Manager > Compare, "By Date": reference archive, compared archive, show results, Finish.</summary>
    <Fact>
    Public Sub ComparisonOfTwoArchives_ShowsTheOneChangedRow()
        MakeArchive("2026-12-15 00.11.00", "Read")
        MakeArchive("2026-12-15 00.21.04", "Change")
        CompareByDate(Nothing, 1)

        ' The result window is an MDI child of the program's main window.
        Dim forms As Object = GetType(ReportScheduling.MainForm).Assembly.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim result As frmComparison = CType(forms.MainForm, Form).MdiChildren.OfType(Of frmComparison)().Single()
        Dim rows As String() = result.ResultsGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.FormattedValue)))).ToArray()
        ' Only the Public share's Everyone row differs: it shows under Added records (first tab), from the compared archive.
        Assert.Equal("Added records", result.CategoryTabControl.SelectedTab.Text)
        Assert.Equal({"2026-12-15 00.21.04|\\FS01|Public|D:\Shares\Public|Everyone|Change|Unlimited|Everyone may read"}, rows)
    End Sub

    ' A value with double quotes.
    ''' <summary>Compare "By Date" of two archives whose Public share's comment holds double quotes: the one changed row is shown with that comment.</summary>
    <Fact>
    Public Sub ComparisonOfTwoArchives_CommentWithQuotes_ShowsTheChangedRow()
        For Each archive In {MakeArchive("2026-12-15 00.11.00", "Read"), MakeArchive("2026-12-15 00.21.04", "Change")}
            Dim csv As String = Path.Combine(archive, "CORP-Domains-Shares.csv")
            System.IO.File.WriteAllText(csv, System.IO.File.ReadAllText(csv).Replace("Everyone may read", "Everyone may """"read"""""))
        Next
        CompareByDate(Nothing, 1)
        Dim forms As Object = GetType(ReportScheduling.MainForm).Assembly.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim result As frmComparison = CType(forms.MainForm, Form).MdiChildren.OfType(Of frmComparison)().Single()
        Assert.Equal({"2026-12-15 00.21.04|\\FS01|Public|D:\Shares\Public|Everyone|Change|Unlimited|Everyone may ""read"""},
                     result.ResultsGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.FormattedValue)))).ToArray())
        result.Close()
    End Sub

    <Fact>
    Public Sub ComparisonWithNoReferenceArchiveSelected_SaysSo_AndStaysOnThatStep()
        MakeArchive("2026-12-15 00.11.00", "Read")
        Dim shown As New List(Of String), stepAfter As String = ""
        Dim wizard As New frmArchiveComparisonwizard
        WhenShown(Function(f) f Is wizard AndAlso wizard.trvRefNameSelByArchives.Nodes.Count > 0,
                  Sub(w)
                      wizard.cmdNext.PerformClick()
                      CloseMessageBox(shown)
                      wizard.cmdNext.PerformClick() ' Next with no archive ticked
                      stepAfter = wizard.lblStep.Text
                      wizard.Close()
                  End Sub)
        wizard.ShowDialog()
        Assert.Equal("Step 2 of 5", stepAfter)
        Assert.Contains("Please select a reference archive for comparison", Assert.Single(shown))
    End Sub

    ''' <summary>Compare "By reports": Next while a report's reference and compared domains still read "Add" says so and stays on that step.</summary>
    <Fact>
    Public Sub ComparisonByReportsWithNoDomainChosen_SaysSo_AndStaysOnThatStep()
        MakeArchive("2026-12-15 00.11.00", "Read")
        Dim shown As New List(Of String), stepAfter As String = ""
        Dim wizard As New frmArchiveComparisonwizard
        WhenShown(Function(f) f Is wizard AndAlso wizard.trvRefNameSelByArchives.Nodes.Count > 0,
                  Sub(w)
                      wizard.optByreport.Checked = True ' "Compare by reports"
                      wizard.cmdNext.PerformClick()
                      wizard.trvRepSelByreports.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = "Domains-Shares").Checked = True
                      wizard.cmdNext.PerformClick()
                      CloseMessageBox(shown)
                      wizard.cmdNext.PerformClick()
                      stepAfter = wizard.lblStep.Text
                      wizard.Close()
                  End Sub)
        wizard.ShowDialog()
        Assert.Equal("Step 3 of 7", stepAfter)
        Assert.Contains("Please select server(s) for each report", Assert.Single(shown))
    End Sub

    ''' <summary>Compare, "By Date", "Export compared results": an HTML file per report in a time-stamped folder of the chosen path, the added and the deleted row under their headings.</summary>
    <Fact>
    Public Sub ComparisonExported_WritesTheAddedAndDeletedRows()
        MakeArchive("2026-12-15 00.11.00", "Read")
        MakeArchive("2026-12-15 00.21.04", "Change")
        Dim exportFolder As String = Path.Combine(folder, "Comparisons")
        Dim offered As String = CompareByDate(exportFolder, 1)

        Assert.Equal(mGlob.CurrentPath("Export", True), offered)
        Dim html As String = System.IO.File.ReadAllText(Assert.Single(Directory.GetFiles(exportFolder, "CORP-Domains-Shares.Html", SearchOption.AllDirectories)))
        Assert.InRange(html.IndexOf("ADDED RECORDS"), 0, html.IndexOf("<td>Change</td>"))
        Assert.InRange(html.IndexOf("DELETED RECORDS"), html.IndexOf("<td>Change</td>"), html.IndexOf("<td>Read</td>"))
        Assert.DoesNotContain("MODIFIED RECORDS", html)
    End Sub

    ' Against two compared archives, each one's results are kept in a file of its own.
    <Fact>
    Public Sub ComparisonExportedAgainstTwoArchives_WritesAFileForEach()
        MakeArchive("2026-12-15 00.11.00", "Read")
        MakeArchive("2026-12-15 00.21.04", "Change")
        MakeArchive("2026-12-15 00.31.00", "Full Control")
        Dim exportFolder As String = Path.Combine(folder, "Comparisons")
        CompareByDate(exportFolder, 1, 2)

        Dim files As String() = Directory.GetFiles(exportFolder, "CORP-Domains-Shares*.Html", SearchOption.AllDirectories)
        Assert.Contains("<td>Change</td>", System.IO.File.ReadAllText(files.Single(Function(f) f.Contains("00.21.04"))))
        Assert.Contains("<td>Full Control</td>", System.IO.File.ReadAllText(files.Single(Function(f) f.Contains("00.31.00"))))
    End Sub

    ''' <summary>Archive Manager > History: an archive's link lists its reports; Remove History deletes the selected archive, Refresh shows the rest.</summary>
    <Fact>
    Public Sub History_ListsAnArchivesReports_AndRemovesTheSelectedOne()
        Dim first As String = MakeArchive("2026-12-15 00.11.00", "Read")
        Dim second As String = MakeArchive("2026-12-15 00.21.04", "Change")
        ' The window MainForm's History item opens (there as an MDI child of the main window, not shown here).
        Dim history As New frmHistoryWindow
        history.Show()
        Dim rowOf = Function(archive As String) history.HistoryGrid.Rows.Cast(Of DataGridViewRow)().SingleOrDefault(Function(r) CStr(r.Cells("ExportPath").Value) = archive)

        Dim shown As String = ""
        WhenShown(Function(f) TypeOf f Is frmReportForm,
                  Sub(f)
                      Dim reports As frmReportForm = CType(f, frmReportForm)
                      shown = String.Join("|", reports.lblArchive.Text, reports.lblArchiveDetails.Text, reports.tvReportList.Nodes(0).Text, reports.tvReportList.Nodes.Count)
                      f.Close()
                  End Sub)
        ' A click on the row's "Click here to view reports" link.
        GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(history.HistoryGrid, {New DataGridViewCellEventArgs(history.HistoryGrid.Columns("BTR").Index, rowOf(second).Index)})
        Assert.Equal(unique & "|Tuesday, 15 December 2026  00.21.04|CORP-Domains-Shares|1", shown)

        rowOf(first).Selected = True
        history.RemoveButton.PerformClick()
        history.RefreshButton.PerformClick()
        Assert.False(Directory.Exists(first))
        Assert.Null(rowOf(first))
        Assert.NotNull(rowOf(second))
        history.Close()
    End Sub

    ''' <summary>Tools > Configuration Settings: SQL Server (a wrong password first), e-mail, Active Directory; then read at the next start.</summary>
    <Fact>
    Public Sub ConfigurationSettings_AreSaved_AndReadBackAtTheNextStart()
        Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", folder)
        Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_LOGINS", "sa=Secret1")
        Dim shown As New List(Of String), stillOpen As Boolean
        Dim dlg As New frmConfigurationSettings With {.ToSelectNodeTag = frmConfigurationSettings.SQL_NODE}
        WhenShown(Function(f) f Is dlg AndAlso dlg.Enabled,
                  Sub(d)
                      dlg.SqlRadio.Checked = True
                      dlg.SqlServerNameTextBox.Text = "localhost"
                      dlg.SqlAuthRadio.Checked = True
                      dlg.SqlUserComboBox.Text = "sa"
                      dlg.SqlPasswordTextBox.Text = "wrong"
                      CloseMessageBox(shown)
                      dlg.OkButton.PerformClick() ' refused by the server
                      stillOpen = dlg.Visible AndAlso ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                      dlg.SqlPasswordTextBox.Text = "Secret1"
                      dlg.OkButton.PerformClick()
                  End Sub)
        dlg.ShowDialog()
        Assert.True(stillOpen)
        Assert.Contains("Login failed for user 'sa'", Assert.Single(shown))

        dlg = New frmConfigurationSettings With {.ToSelectNodeTag = frmConfigurationSettings.EMAIL_NODE}
        WhenShown(Function(f) f Is dlg AndAlso dlg.Enabled,
                  Sub(d)
                      dlg.trvSettings.SelectedNode = dlg.trvSettings.Nodes(0).Nodes(frmConfigurationSettings.ENUMERATION_NODE)
                      dlg.AdRadio.Checked = True
                      dlg.trvSettings.SelectedNode = dlg.trvSettings.Nodes(0).Nodes(frmConfigurationSettings.EMAIL_NODE)
                      dlg.SmtpServerTextBox.Text = "mail.corp.example.local"
                      dlg.FromAddressTextBox.Text = "auditor@corp.example.local"
                      dlg.OkButton.PerformClick()
                  End Sub)
        dlg.ShowDialog()

        ' The next start reads the settings file as the program's Startup does.
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
        Dim windows As Boolean = True, server As String = "", user As String = ""
        Assert.Equal("SQL", StartupHelpers.FindDatabase(settingsFile, windows, server, user))
        Assert.Equal({"localhost", "sa"}, {server, user})
        Assert.False(windows)
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
        ADConnectionManager.SQLServerName = server : ADConnectionManager.SQLServerUserName = user
        ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(user)
        Assert.True(StartupHelpers.FindEnumMode(settingsFile, ADConnectionManager.EnumerationMode))
        Assert.Equal(CInt(mGlob.ServerEnumeration.ActiveDirectory), ADConnectionManager.EnumerationMode)

        dlg = New frmConfigurationSettings With {.ToSelectNodeTag = frmConfigurationSettings.SQL_NODE}
        Dim seen As String = ""
        WhenShown(Function(f) f Is dlg AndAlso dlg.Enabled,
                  Sub(d)
                      seen = String.Join("|", dlg.SqlRadio.Checked, dlg.SqlServerNameTextBox.Text, dlg.SqlUserComboBox.Text, dlg.SmtpServerTextBox.Text, dlg.FromAddressTextBox.Text)
                      dlg.Close()
                  End Sub)
        dlg.ShowDialog()
        Assert.Equal("True|localhost|sa|mail.corp.example.local|auditor@corp.example.local", seen)
    End Sub

    ''' <summary>Configuration Settings > User Connection Profiles > Add (frmNewUserProfile): listed with its description, also at the next opening.</summary>
    <Fact>
    Public Sub UserConnectionProfile_Added_IsListedWithItsDescription()
        Dim dlg As New frmConfigurationSettings
        WhenShown(Function(f) f Is dlg AndAlso dlg.Enabled,
                  Sub(d)
                      WhenShown(Function(f) TypeOf f Is frmNewUserProfile,
                                Sub(f)
                                    Dim profile As frmNewUserProfile = CType(f, frmNewUserProfile)
                                    profile.txtUserName.Text = "CORP\auditor"
                                    profile.txtPassword.Text = "P@ssw0rd" : profile.txtConfirmPassword.Text = "P@ssw0rd"
                                    profile.txtDescription.Text = "Audit account"
                                    profile.cmdOK.PerformClick()
                                End Sub)
                      ' Selecting the node reloads the list through the status window, over this modal dialog.
                      dlg.trvSettings.SelectedNode = dlg.trvSettings.Nodes(0).Nodes(frmConfigurationSettings.PROFILE_NODE)
                      dlg.AddProfileButton.PerformClick()
                      dlg.Close()
                  End Sub)
        dlg.ShowDialog()

        dlg = New frmConfigurationSettings With {.ToSelectNodeTag = frmConfigurationSettings.PROFILE_NODE}
        Dim listed As String() = Nothing
        WhenShown(Function(f) f Is dlg AndAlso dlg.Enabled,
                  Sub(d)
                      listed = dlg.lstProfiles.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "|" & i.SubItems(1).Text).ToArray()
                      dlg.Close()
                  End Sub)
        dlg.ShowDialog()
        Assert.Contains("CORP\auditor|Audit account", listed)
    End Sub

    ''' <summary>The account picker 001's wizards open (004's frmAccLoadDlg), browser service: a domain lists its computers, a controller its accounts.</summary>
    <Fact>
    Public Sub AccountPicker_ListsADomainsComputers_AndAControllersAccounts()
        ' The program's start, as far as the picker's stores need it.
        Assert.True(StartupHelpers.CheckRequiredDlls())
        StartupHelpers.CheckMDAC()
        StartupHelpers.Initialize()
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
        Dim groups As String = "", accounts As New List(Of String)
        Dim dlg As New NTFSAuditorDomainScanner.frmAccLoadDlg
        WhenShown(Function(f) f Is dlg,
                  Sub(d)
                      Dim corp As TreeNode = dlg.tvwUserListServers.Nodes("Slash").Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "CORP")
                      corp.Expand()
                      groups = String.Join("|", corp.Nodes.Cast(Of TreeNode)().Select(Function(g) g.Text & ":" & String.Join(",", g.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))))
                      Dim dc As TreeNode = corp.Nodes("DC").Nodes(0)
                      dc.Expand()
                      accounts.AddRange(dc.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
                      dlg.Close()
                  End Sub)
        dlg.ShowDialog()
        Assert.Equal("Domain Controllers:DC01|Servers/Workstations:FS01,WS01", groups)
        Assert.Contains("CORP\alice", accounts)
    End Sub

    ''' <summary>Compare "By reports": the category's report ticked, the item with that text chosen in its reference and compared pickers (what each picker lists noted in listed,
    ''' with whether its OK button lies inside it), an earlier and a later time period, show results. Gives the result window's added and deleted rows, and the summary step's text.</summary>
    Private Function CompareByReports(ByVal category As String, ByVal report As String, ByVal item As String, ByVal referencePeriod As String, ByVal comparedPeriod As String,
                                      ByVal listed As List(Of String)) As String()()
        Dim wizard As New frmArchiveComparisonwizard, summary As String = ""
        ' The wizard's domain, server or time period dialog: the item with that text ticked, OK.
        Dim pick = Sub(dialog As Type, text As String)
                       WhenShown(Function(f) f.GetType() Is dialog,
                                 Sub(f)
                                     Dim list As CheckedListBox = If(TypeOf f Is frmServerSelection, CType(f, frmServerSelection).ServerListBox, CType(f, frmTimePeriodSelectionByreports).TimePeriodList)
                                     Dim ok As Button = If(TypeOf f Is frmServerSelection, CType(f, frmServerSelection).OkButton, CType(f, frmTimePeriodSelectionByreports).OkButton)
                                     If TypeOf f Is frmServerSelection Then listed.Add(f.Text & ": " & String.Join(", ", list.Items.Cast(Of String)()) & If(f.ClientRectangle.Contains(f.RectangleToClient(ok.RectangleToScreen(ok.ClientRectangle))), "", " (OK outside)"))
                                     list.SetItemChecked(list.Items.Cast(Of String)().ToList().FindIndex(Function(i) i.Contains(text)), True)
                                     ok.PerformClick()
                                 End Sub)
                   End Sub
        Dim click = Sub(node As TreeNode)
                        node.TreeView.SelectedNode = node
                        GetType(TreeView).GetMethod("OnNodeMouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(node.TreeView, {New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
                    End Sub
        WhenShown(Function(f) f Is wizard AndAlso wizard.trvRefNameSelByArchives.Nodes.Count > 0,
                  Sub(w)
                      wizard.optByreport.Checked = True ' "Compare by reports"
                      wizard.cmdNext.PerformClick()
                      wizard.CboRepSelByreports.SelectedItem = category
                      wizard.trvRepSelByreports.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = report).Checked = True
                      wizard.cmdNext.PerformClick()
                      ' A click on the report's reference and compared cells.
                      For Each column In If(category = "Server reports", {"Refserver", "Compserver"}, {"Refdomain", "Compdomain"})
                          pick(GetType(frmServerSelection), item)
                          GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(wizard.dgServerSelByreports, {New DataGridViewCellEventArgs(wizard.dgServerSelByreports.Columns(column).Index, 0)})
                      Next
                      wizard.cmdNext.PerformClick()
                      click(wizard.trvRefServerTimeSelByreports.Nodes(0).Nodes(0)) ' the reference domain or server
                      pick(GetType(frmTimePeriodSelectionByreports), referencePeriod)
                      wizard.cmdAddRefServerTimeByreports.PerformClick() ' "Select time period"
                      wizard.cmdNext.PerformClick()
                      click(wizard.trvCompTimeSelection.Nodes(0).Nodes(0))
                      pick(GetType(frmTimePeriodSelectionByreports), comparedPeriod)
                      wizard.cmdAddComparedTimeByreports.PerformClick() ' "Add" compared time periods
                      wizard.cmdNext.PerformClick()
                      wizard.cmdNext.PerformClick()
                      summary = wizard.SummaryRichTextBox.Text
                      wizard.cmdFinish.PerformClick() ' "Finish"
                  End Sub)
        wizard.ShowDialog()

        Dim forms As Object = GetType(ReportScheduling.MainForm).Assembly.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim result As frmComparison = CType(forms.MainForm, Form).MdiChildren.OfType(Of frmComparison)().Single()
        Dim rows = Function() result.ResultsGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.FormattedValue)))).ToArray()
        Dim added As String() = rows()
        result.CategoryTabControl.SelectedTab = result.DeletedTab ' as a click on the tab (the hidden window's tab control raises no event)
        GetType(TabControl).GetMethod("OnSelectedIndexChanged", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(result.CategoryTabControl, {EventArgs.Empty})
        Dim deleted As String() = rows()
        result.Dispose() ' the main window's other comparison tests look for theirs
        Return {added, deleted, New String() {summary}}
    End Function

    ''' <summary>Compare "By reports": Domains-Shares, CORP as reference and compared domain, an earlier and a later time period, show results.</summary>
    <Fact>
    Public Sub ComparisonByReports_ShowsTheChangedRowOfTheChosenTimePeriods()
        MakeArchive("2026-12-15 00.11.00", "Read")
        MakeArchive("2026-12-15 00.21.04", "Change")
        Dim rows = CompareByReports("Domain reports", "Domains-Shares", "CORP", "00.11.00", "00.21.04", New List(Of String))
        Assert.Contains("00.11.00", rows(2)(0))
        Assert.Contains("00.21.04", rows(2)(0))
        Assert.Equal({"2026-12-15 00.21.04|\\FS01|Public|D:\Shares\Public|Everyone|Change|Unlimited|Everyone may read"}, rows(0))
    End Sub

    ''' <summary>Archive > Builtin Reports (as MainForm opens ArchiveExportForm for a category; with none, Archive > Standard reports), the program started.</summary>
    Private Function OpenBuiltinArchive(ByVal category As PowerExportForm.ReportCategory, ByVal name As String) As ArchiveExportForm
        DatabaseHelper.CheckandCreateDatabaseSettings(settingsFile, "MDB", False, "", "", ADConnectionManager.EnumerationMode)
        Return ShowArchiveWizard(category, name)
    End Function

    ''' <summary>The program started on the settings file as it is, Archive > Builtin Reports for a category (with none, Archive > Standard reports) as MainForm opens it.</summary>
    Friend Shared Function ShowArchiveWizard(ByVal category As PowerExportForm.ReportCategory, ByVal name As String) As ArchiveExportForm
        Assert.True(StartupHelpers.CheckRequiredDlls())
        StartupHelpers.CheckMDAC()
        StartupHelpers.Initialize()
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService ' the hosts dialog's domain > computers tree
        Dim task As New ScheduledTask With {.Mode = "Create", .ScheduledReportCategory = category,
                                            .TaskType = If(category = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown, mGlob.TaskTypeEnum.TaskTypeStandard, mGlob.TaskTypeEnum.TaskTypeBuiltin)}
        DatabaseHelper.MoveDataForTaskEx("Temp", task)
        Dim wizard As New ArchiveExportForm With {.SelectedBuiltinReportName = name, .gTaskSettings = task}
        wizard.Show()
        Return wizard
    End Function

    ''' <summary>The wizard's steps to Finish, the task saved (edited: updated) under that name (run as CORP\alice), then run by the schedule runner (006) as the task scheduler runs it: the CSV of its archive (the folder of its latest tblArchiveHistory row).</summary>
    Friend Shared Function SaveAndRunArchive(ByVal wizard As ArchiveExportForm, ByVal name As String) As String
        Dim nextButton As Button = CType(wizard.Controls.Find("cmdNext", True)(0), Button), shown As New List(Of String)
        Do Until nextButton.Text = "&Finish"
            If wizard.TxtTaskName.Visible Then
                wizard.TxtTaskName.Text = name
                wizard.txtRunas.Text = "CORP\alice"
                WhenShown(Function(f) f.Name = "frmPassword",
                          Sub(f)
                              CType(f, frmPassword).txtPassword.Text = "secret"
                              CType(f, frmPassword).txtConfirm.Text = "secret"
                              CType(f, frmPassword).cmdOK.PerformClick()
                          End Sub)
            End If
            nextButton.PerformClick()
        Loop
        CloseMessageBox(shown)
        nextButton.PerformClick()
        Assert.Equal({If(wizard.gTaskSettings.Mode = "Create", "Task created successfully.", "'" & name & "' has been updated.")}, shown)
        RunArchive(name)
        Dim archive As String = CStr(Execute("SELECT ExportPath FROM tblArchiveHistory WHERE [Archive Name] = @p ORDER BY rowid DESC", name))
        Assert.NotNull(archive)
        Return String.Concat(Directory.GetFiles(archive.Replace("\", "/"), "*.csv").Select(AddressOf System.IO.File.ReadAllText))
    End Function

    ''' <summary>The archive task run by the schedule runner (006) as the task scheduler runs it.</summary>
    Private Shared Sub RunArchive(ByVal name As String)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(ArchiveExportForm).Assembly.Location), "NTFSSecurityAuditorSchedule.exe") & """ " & name) With {.UseShellExecute = False}
        Using p As Process = Process.Start(info)
            Assert.True(p.WaitForExit(180000), "the scheduled task did not end")
        End Using
    End Sub

    Friend Shared Sub Click(ByVal node As TreeNode)
        GetType(TreeView).GetMethod("OnNodeMouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(node.TreeView, {New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
    End Sub

    ''' <summary>Archive > Builtin Reports > Shares and Resources: its built-in reports, the one ticked on the server page with its default criteria; saved with FS01 and run, its archive holds FS01's shares.</summary>
    <Fact>
    Public Sub BuiltinArchiveOfSharesAndResources_TakesItsBuiltinReports()
        Dim wizard = OpenBuiltinArchive(PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS, "Shares and Resources")
        Dim reports As TreeView = CType(wizard.Controls.Find("tvwReports", True)(0), TreeView)
        Assert.Equal({"Report16", "Report17"}, reports.Nodes("Shares and Resources").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Name).ToArray())
        reports.Nodes.Find("Report17", True)(0).Checked = True
        Click(reports.Nodes.Find("Report17", True)(0))
        CType(wizard.Controls.Find("cmdNext", True)(0), Button).PerformClick()
        Assert.Equal({"Report17"}, CType(wizard.Controls.Find("tvwServerReports", True)(0), TreeView).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Name).ToArray())
        Assert.True(mGlob.HasData("Select * from [tblCriteria1] where [ReportID] = 'Report17' and [Criteria1] = 'Folder Share'", StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")))
        WhenShown(Function(f) f.Name = "frmEnterprise",
                  Sub(f)
                      GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                      Dim corp As TreeNode = CType(f.Controls.Find("tvwEnterprise", True)(0), TreeView).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
                      corp.Expand()
                      Dim fs01 As TreeNode = corp.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "FS01")
                      fs01.Checked = True
                      Click(fs01)
                      CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                  End Sub)
        CType(wizard.Controls.Find("cmdDomainList1", True)(0), Button).PerformClick() ' the report's servers: FS01
        Dim csv As String = SaveAndRunArchive(wizard, unique)
        wizard.Dispose()
        Assert.Contains("""FS01"",""Finance"",""D:\Shares\Finance"",""CORP\Finance"",""Change""", csv)
    End Sub

    ''' <summary>Archive > Builtin Reports > Permissions: a folder report, FS01 ticked in the hosts dialog: its shares are collected and listed; saved with one ticked and run, its archive holds that share's permissions.</summary>
    <Fact>
    Public Sub BuiltinArchiveOfPermissions_ListsTheSharesOfTheServerTicked()
        Dim wizard = OpenBuiltinArchive(PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS, Nothing)
        Click(CType(wizard.Controls.Find("tvwReports", True)(0), TreeView).Nodes.Find("Report213", True)(0))
        WhenShown(Function(f) f.Name = "frmEnterprise",
                  Sub(f)
                      GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                      Dim corp As TreeNode = CType(f.Controls.Find("tvwEnterprise", True)(0), TreeView).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
                      corp.Checked = True
                      Click(corp) ' its computers are listed, ticked
                      For Each computer As TreeNode In corp.Nodes.Cast(Of TreeNode)().Where(Function(n) n.Text <> "FS01").ToList()
                          computer.Checked = False
                          Click(computer)
                      Next
                      CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                  End Sub)
        CType(wizard.Controls.Find("cmdNext", True)(0), Button).PerformClick()
        Dim listed As ListViewItem() = CType(wizard.Controls.Find("lvwFolders", True)(0), ListView).Items.Cast(Of ListViewItem)().ToArray()
        Assert.Equal({"\\fs01\finance", "\\fs01\home$", "\\fs01\public"}, listed.Select(Function(i) i.Text).OrderBy(Function(x) x).ToArray())
        listed.Single(Function(i) i.Text = "\\fs01\finance").Checked = True
        Dim csv As String = SaveAndRunArchive(wizard, unique)
        wizard.Dispose()
        Assert.Contains("CORP\Finance", csv)
    End Sub

    ' The level box of Folder Options follows "Traverse" as well as "Include sub-folders".
    ''' <summary>Archive > Builtin Reports > Permissions: a folder report, FS01 ticked in the hosts dialog, the first listed share's Folder Options (all sub-folders): the level box is off while traverse is unticked.</summary>
    <Fact>
    Public Sub BuiltinArchive_FolderOptionsOfAListedShare_LevelIsOffWhileTraverseIsUnticked()
        Dim wizard = OpenBuiltinArchive(PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS, Nothing)
        Click(CType(wizard.Controls.Find("tvwReports", True)(0), TreeView).Nodes.Find("Report213", True)(0))
        WhenShown(Function(f) f.Name = "frmEnterprise",
                  Sub(f)
                      GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                      TickDC01AndFS01(f)
                      CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                  End Sub)
        CType(wizard.Controls.Find("cmdNext", True)(0), Button).PerformClick()
        Dim states As Boolean() = Nothing
        WhenShown(Function(f) f.Name = "frmFolderOptions",
                  Sub(f)
                      states = {CType(f.Controls.Find("chkinclude", True)(0), CheckBox).Checked, CType(f.Controls.Find("chkTraverse", True)(0), CheckBox).Checked, f.Controls.Find("UDLevel", True)(0).Enabled}
                      f.Close()
                  End Sub)
        CType(wizard.Controls.Find("cmdEditFolderSettings", True)(0), Button).PerformClick()
        wizard.Dispose()
        Assert.Equal({True, False, False}, states)
    End Sub

    ' The accounts step's server chosen with "Select Server..." (the hosts dialog with one server to choose).
    ''' <summary>Archive > Builtin Reports > Permissions, effective permissions for specific users and groups on folders (an evaluation copy of CORP): DC01 selected in the hosts
    ''' dialog, its CORP\alice (denied on Finance\Payroll) and CORP\bob (a right there only through the Payroll group) added, \\FS01\Finance\Payroll typed: saved and run,
    ''' the archive has bob's rights through Payroll and no right of alice's.</summary>
    <Fact>
    Public Sub BuiltinArchiveOfEffectivePermissions_AccountsOfTheServerSelected()
        Dim wizard = OpenBuiltinArchive(PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS, Nothing)
        mVariables.gvarAppEvaluationDomainList = {"CORP"} ' the evaluation copy's one domain
        Click(CType(wizard.Controls.Find("tvwReports", True)(0), TreeView).Nodes.Find("Report224", True)(0))
        CType(wizard.Controls.Find("cmdNext", True)(0), Button).PerformClick()
        Dim shown As New List(Of String)
        WhenShown(Function(f) f.Name = "frmEnterprise",
                  Sub(f)
                      GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                      Dim corp As TreeNode = CType(f.Controls.Find("tvwEnterprise", True)(0), TreeView).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
                      corp.Expand()
                      corp.TreeView.SelectedNode = corp.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "DC01")
                      CloseMessageBox(shown, f)
                      CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                      If f.Visible Then f.Close()
                  End Sub)
        CType(wizard.Controls.Find("cmdDomainList2", True)(0), Button).PerformClick() ' Select Server...
        Assert.Empty(shown)
        CType(wizard.Controls.Find("cmdNext", True)(0), Button).PerformClick()
        For Each row In CType(wizard.Controls.Find("dgAccountList", True)(0), DataGridView).Rows.Cast(Of DataGridViewRow)()
            row.Selected = {"CORP\alice", "CORP\bob"}.Contains(CStr(row.Cells(0).Value))
        Next
        CType(wizard.Controls.Find("cmdAddAccntToList", True)(0), Button).PerformClick()
        WhenShown(Function(f) f.Name = "frmEnterprise", Sub(f) f.Close()) ' the shares' servers: none, the folder typed
        CType(wizard.Controls.Find("cmdNext", True)(0), Button).PerformClick()
        CType(wizard.Controls.Find("txtFolderPath", True)(0), TextBox).Text = "\\FS01\Finance\Payroll"
        CType(wizard.Controls.Find("cmdAddFolder", True)(0), Button).PerformClick()
        Dim csv As String = SaveAndRunArchive(wizard, unique)
        wizard.Dispose()
        Assert.Contains("""CORP\alice"",""Explicitly assigned"",""""", csv) ' denied: no right
        Assert.Matches("""CORP\\bob"",""Inherited from: CORP\\Payroll\s+Explicitly assigned"",""Create Files / Write Data""", csv)
    End Sub

    ''' <summary>Archive wizard: Shares and Resources-Shares (or the report of that key) ticked, Next, its hosts (a Domains report's domains) chosen by choose in the hosts dialog (activated) and OK, then added.</summary>
    Friend Shared Sub ChooseSharesReportHosts(ByVal wizard As Form, ByVal choose As Action(Of Form), Optional ByVal key As String = "Shares and Resources-Shares")
        Dim report As TreeNode = CType(wizard.Controls.Find("tvwReports", True)(0), TreeView).Nodes.Find(key, True)(0)
        report.Checked = True
        Click(report)
        CType(wizard.Controls.Find("cmdNext", True)(0), Button).PerformClick()
        WhenShown(Function(f) f.Name = "frmEnterprise",
                  Sub(f)
                      GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                      choose(f)
                      CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                  End Sub)
        CType(wizard.Controls.Find(If(key.StartsWith("Domains-"), "cmdDomainList0", "cmdDomainList1"), True)(0), Button).PerformClick()
    End Sub

    ''' <summary>The hosts dialog's CORP expanded, DC01 and FS01 ticked.</summary>
    Friend Shared Sub TickDC01AndFS01(ByVal f As Form)
        Dim corp As TreeNode = CType(f.Controls.Find("tvwEnterprise", True)(0), TreeView).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
        corp.Expand()
        For Each computer In corp.Nodes.Cast(Of TreeNode)().Where(Function(n) n.Text = "DC01" OrElse n.Text = "FS01")
            computer.Checked = True
            Click(computer)
        Next
    End Sub

    ' A Domains report restricted to two of the domain's three computers.
    ''' <summary>Archive > Standard reports, Domains-Shares, CORP added with FS01 and WS01 ticked (a restricted scan): saved and run by the schedule runner, its archive holds FS01's shares and not the third computer's (DC01's NETLOGON).</summary>
    <Fact>
    Public Sub StandardArchive_DomainRestrictedToTwoComputers_ArchivesJustTheirShares()
        Dim wizard = OpenBuiltinArchive(PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown, Nothing)
        ChooseSharesReportHosts(wizard, Sub(f)
                                            Dim corp As TreeNode = CType(f.Controls.Find("tvwEnterprise", True)(0), TreeView).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
                                            corp.Expand()
                                            For Each computer In corp.Nodes.Cast(Of TreeNode)().Where(Function(n) n.Text <> "DC01")
                                                computer.Checked = True
                                                Click(computer)
                                            Next
                                        End Sub, "Domains-Shares")
        Assert.Equal("CORP [Restricted Scan]", CStr(CType(wizard.Controls.Find("grdDomains", True)(0), DataGridView).Rows(0).Cells(0).Value))
        Dim csv As String = SaveAndRunArchive(wizard, unique)
        wizard.Dispose()
        Assert.Contains("""Finance""", csv)
        Assert.DoesNotContain("NETLOGON", csv)
    End Sub

    ' The schedule step left and come back to.
    ''' <summary>Archive > Standard reports, Domains-Shares and Shares and Resources-Shares (DC01 and FS01 each), a repeating schedule (frmAdvanced), Back and Next on the schedule step: the saved task keeps the repetition.</summary>
    <Fact>
    Public Sub StandardArchive_ScheduleStepLeftAndComeBackTo_KeepsTheRepetition()
        Dim wizard = OpenBuiltinArchive(PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown, Nothing)
        Dim reports As TreeView = CType(wizard.Controls.Find("tvwReports", True)(0), TreeView)
        Dim nextButton As Button = CType(wizard.Controls.Find("cmdNext", True)(0), Button)
        For Each report In {"Domains-Shares", "Shares and Resources-Shares"}
            reports.Nodes.Find(report, True)(0).Checked = True
            Click(reports.Nodes.Find(report, True)(0))
        Next
        For Each hosts In {"cmdDomainList0", "cmdDomainList1"}
            nextButton.PerformClick()
            WhenShown(Function(f) f.Name = "frmEnterprise",
                      Sub(f)
                          GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                          TickDC01AndFS01(f)
                          CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                      End Sub)
            CType(wizard.Controls.Find(hosts, True)(0), Button).PerformClick()
        Next
        nextButton.PerformClick()
        nextButton.PerformClick() ' the schedule step
        WhenShown(Function(f) f.Name = "frmAdvanced", Sub(f)
                                                         CType(f, frmAdvanced).chkRepeat.Checked = True
                                                         CType(f, frmAdvanced).cmdOK.PerformClick()
                                                     End Sub)
        CType(wizard.Controls.Find("cmdAdvanced", True)(0), Button).PerformClick()
        CType(wizard.Controls.Find("cmdBack", True)(0), Button).PerformClick()
        SaveAndRunArchive(wizard, unique)
        wizard.Dispose()
        Dim saved As New ScheduledTaskSettings
        Assert.True(PowerExportForm.ReadTaskDetails(unique, saved))
        Assert.True(saved.m_blnRepeat)
    End Sub

    ' An archive whose servers come from a scan profile.
    ''' <summary>Archive > Standard reports, Shares and Resources-Shares, its servers from a scan profile of FS01 and WS01 (made in F9's Scan Profiles Manager) chosen in the hosts dialog: saved and run, each computer's archive has its history row.</summary>
    <Fact>
    Public Sub StandardArchive_ServersFromAScanProfile_EachComputersArchiveIsInTheHistory()
        Dim wizard = OpenBuiltinArchive(PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown, Nothing)
        CloseMessageBox(New List(Of String)) ' "... has been created."
        PowerExportTests.MakeScanProfile(unique, "CORP\FS01", "CORP\WS01")
        ChooseSharesReportHosts(wizard, Sub(f)
                                            CType(f.Controls.Find("optScanOption1", True)(0), RadioButton).PerformClick()
                                            Dim profiles As ComboBox = CType(f.Controls.Find("cboScanProfiles", True)(0), ComboBox)
                                            profiles.SelectedIndex = profiles.FindStringExact(unique)
                                        End Sub)
        Assert.Contains("""Finance""", SaveAndRunArchive(wizard, unique))
        wizard.Dispose()
        Assert.Equal("FS01-Shares and Resources-Shares|FS01;WS01-Shares and Resources-Shares|WS01",
                     CStr(Execute("SELECT group_concat(ServerReportName || '|' || [Source Name], ';') FROM (SELECT * FROM tblArchiveHistory WHERE [Archive Name] = @p ORDER BY ServerReportName)", unique)))
    End Sub

    ''' <summary>Archive > Standard reports, Shares and Resources-Shares of DC01 and FS01, run twice by the schedule runner (a share added to FS01 and one removed between the runs); Compare by reports, Server reports: both pickers list both computers, and FS01 at the two time periods shows the added and the deleted share.</summary>
    <Fact>
    Public Sub ComparisonByReports_ServerReportsOfTwoRuns_ListTheComputers_AndShowTheAddedAndDeletedShares()
        Dim wizard = OpenBuiltinArchive(PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown, Nothing)
        ChooseSharesReportHosts(wizard, AddressOf TickDC01AndFS01)
        SaveAndRunArchive(wizard, unique)
        wizard.Dispose()
        Dim network As String = Path.Combine(Path.GetDirectoryName(GetType(ArchiveExportForm).Assembly.Location), "Network")
        System.IO.File.WriteAllText(Path.Combine(folder, "net.xml"), System.IO.File.ReadAllText(Path.Combine(network, "SampleNetwork.xml")).Replace("folder=""SampleShares", "folder=""" & network & "/SampleShares").Replace("name=""Home$""", "name=""Projects"""))
        Dim previous As String = Environment.GetEnvironmentVariable("SECURITY_NETWORK_FILE")
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", Path.Combine(folder, "net.xml"))
        Threading.Thread.Sleep(1000) ' the next run's time-stamped folder
        RunArchive(unique)
        Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", previous)
        Dim period = Function(order As String) CStr(Execute("SELECT [Exported Date] FROM tblArchiveHistory WHERE [Archive Name] = @p ORDER BY rowid " & order, unique))
        Dim listed As New List(Of String)
        Dim rows = CompareByReports("Server reports", "Shares and Resources-Shares", "FS01", period("ASC"), period("DESC"), listed)
        Assert.Equal({"Select reference server: DC01 (CORP), FS01 (CORP)", "Select compared server(s): DC01 (CORP), FS01 (CORP)"}, listed)
        Assert.Contains("|Projects|D:\Shares\Home|", Assert.Single(rows(0)))
        Assert.Contains("|Home$|D:\Shares\Home|", Assert.Single(rows(1)))
    End Sub
End Class
