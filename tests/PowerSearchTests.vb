' Tests of Power Search through the wizard and results window as MainForm opens them, over a
' network file of its own: share \\FS9\Data (Administrators Full Control, Engineers Modify, bob Read &
' Execute, carol special Delete; Engineers' deletes audited) and its sub-folder Projects (alice allowed
' and dave denied Full Control). The program's start and the message/progress handling are BuiltinReportTests'.
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports ReportScheduling
Imports NTFSAUDITOR

''' <summary>
''' Tests Power Search end to end by building, once per test process, a temporary share folder and a
''' network description file that the program reads through SECURITY_NETWORK_FILE. After that, each
''' test constructs a new BuiltinReportTests to start the program. Search drives the wizard page by
''' page with button clicks and opens the results window as an MDI child. Rows turns that window's
''' grid into pipe-joined strings that the assertions compare. Dispose closes the results windows
''' before disposing the program.
''' </summary>
Public Class PowerSearchTests
    Implements IDisposable
    ''' <summary>
    ''' The GUID in "N" form has no hyphens, so each run gets its own folder, and being Shared it is
    ''' the same folder for every test instance.
    ''' </summary>
    Private Shared ReadOnly root As String = Path.Combine(Path.GetTempPath(), "i24-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Shared so the setup files are written only once: the constructor writes them only while this
    ''' is still Nothing, and nothing shown resets it.
    ''' </summary>
    Private Shared program As BuiltinReportTests

    Public Sub New()
        If program Is Nothing Then
            Dim share As String = Path.Combine(root, "share")
            Directory.CreateDirectory(Path.Combine(share, "Projects"))
            File.WriteAllText(Path.Combine(share, "Projects", "plan.txt"), "plan")
            ' Domain SID prefix with its trailing dash; each account's SID is this plus a relative
            ' id, e.g. d & "1104" gives S-1-5-21-7-8-9-1104, the same SIDs used in the sddl
            ' strings so their entries resolve to named accounts.
            Dim d As String = "S-1-5-21-7-8-9-"
            ' The Share's folder attribute names the "share" directory created above, and each
            ' Security path is relative to it, with the empty path being the share itself.
            File.WriteAllText(Path.Combine(root, "net.xml"),
                "<Network><Domain name=""CORP"" sid=""S-1-5-21-7-8-9"" controller=""DC9"">" &
                "<Account type=""User"" name=""alice"" sid=""" & d & "1104"" /><Account type=""User"" name=""bob"" sid=""" & d & "1105"" />" &
                "<Account type=""User"" name=""dave"" sid=""" & d & "1106"" /><Account type=""User"" name=""carol"" sid=""" & d & "1107"" />" &
                "<Account type=""Global Group"" name=""Engineers"" sid=""" & d & "1110"" />" &
                "<Computer name=""FS9"" role=""Member""><Share name=""Data"" path=""D:\Data"" folder=""share"">" &
                "<Security path="""" sddl=""O:BAG:SYD:PAI(A;OICI;FA;;;BA)(A;OICI;0x1301bf;;;" & d & "1110)(A;OICI;0x1200a9;;;" & d & "1105)(A;OICI;SDRC;;;" & d & "1107)S:(AU;OICISA;SD;;;" & d & "1110)"" />" &
                "<Security path=""Projects"" sddl=""O:BAG:SYD:AI(D;OICI;FA;;;" & d & "1106)(A;OICI;FA;;;" & d & "1104)(A;OICIID;FA;;;BA)(A;OICIID;0x1301bf;;;" & d & "1110)(A;OICIID;0x1200a9;;;" & d & "1105)"" />" &
                "<Security path=""Projects\plan.txt"" sddl=""O:BAG:SYD:AI(A;;FA;;;" & d & "1105)(A;ID;FA;;;BA)"" />" &
                "</Share></Computer></Domain></Network>")
            ' Set before the program is constructed below, so it is already in place when the
            ' program starts.
            Environment.SetEnvironmentVariable("SECURITY_NETWORK_FILE", Path.Combine(root, "net.xml"))
        End If
        ' xUnit makes a new instance per test, so every test starts its own program over the
        ' shared files.
        program = New BuiltinReportTests()
    End Sub

    ' The results windows are closed while the display is there (left to Mono's finaliser, they end the run with an error).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToArray takes a snapshot first, because closing a form changes Application.OpenForms
        ' during the loop.
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Name = "frmPowerSearchReports").ToArray()
            f.Close()
        Next
        program.Dispose()
    End Sub

    ''' <summary>
    ''' Searches all nested controls and takes the first match; an empty result throws
    ''' IndexOutOfRangeException, which fails the test.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal owner As Control, ByVal name As String) As T
        Return CType(owner.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>The wizard as MainForm opens it for \\FS9\Data, the given tree's permission ticked, then the results window's grid.</summary>
    Private Shared Function Search(ByVal acl As String, ByVal tree As String, ByVal permission As String, Optional ByVal advancedRadio As Boolean = False, Optional ByVal files As Boolean = False) As DataGridView
        ' IsDialogCancelled starts True so the later Assert.False proves the wizard ran through to
        ' its end.
        Dim info As New BuiltinReportSelectionInfo With {.ReportCategory = "Power Search", .IspermissionReport = True, .IsSearchReport = True, .IsDialogCancelled = True}
        Dim audit As New AuditInfoSelection
        DatabaseHelper.IsSearchReport = True
        Dim wizard As New frmPowerSearchWizard(acl)
        wizard.BRSelectionInfoObject = info
        wizard.ASACLInfo = audit
        wizard.IsInputFromActionPane = False
        wizard.Show()
        ' This button is clicked four times to move the wizard forward, each click advancing one
        ' page.
        Dim nextButton = Find(Of Button)(wizard, "cmdCancel")
        Find(Of TextBox)(wizard, "txtFolderPath").Text = "\\FS9\Data"
        Find(Of Button)(wizard, "cmdAddFolder").PerformClick()
        ' Set before the first click, while the folder page is still shown.
        Find(Of CheckBox)(wizard, "chkFiles").Checked = files
        nextButton.PerformClick()
        If advancedRadio Then Find(Of RadioButton)(wizard, "optAdvPermission").Checked = True
        ' Only top-level nodes are searched, and First throws if none has the given text.
        Find(Of TreeView)(wizard, tree).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = permission).Checked = True
        nextButton.PerformClick()
        nextButton.PerformClick()
        ' A random four-character suffix keeps saved report names from clashing across tests and
        ' runs.
        Find(Of TextBox)(wizard, "txtReportName").Text = "i24 " & acl & " " & permission & " " & Guid.NewGuid().ToString("N").Substring(0, 4)
        nextButton.PerformClick()
        Assert.False(info.IsDialogCancelled)
        Dim results As New frmPowerSearchReports
        results.BRSelectionInfoObject = info
        ' The audit selection is handed on only when the wizard marked the report as an audit
        ' report.
        If info.IsAuditReport Then results.ASACLInfo = audit
        ' First throws if no MDI container form is open, so the program must already be started.
        results.MdiParent = Application.OpenForms.Cast(Of Form)().First(Function(f) f.IsMdiContainer)
        results.Show()
        results.Collect(False)
        Return results.Grd1
    End Function

    ''' <summary>
    ''' Each header maps to the index of the first column with that text, and a missing header
    ''' throws. Each row's chosen cells are joined with "|". Nothing becomes "" through the &amp; ""
    ''' concatenation and is then trimmed, e.g. cells "CORP\dave " and "Deny" give "CORP\dave|Deny".
    ''' </summary>
    Private Shared Function Rows(ByVal grid As DataGridView, ParamArray headers() As String) As List(Of String)
        Dim cols = headers.Select(Function(h) grid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.HeaderText = h).Index).ToList()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", cols.Select(Function(c) CStr(r.Cells(c).Value & "").Trim()))).ToList()
    End Function

    <Fact>
    Public Sub PermissionSearch_FullControl_ListsTheFullControlEntriesOfTheShareAndItsSubFolder()
        ' Sorted before comparing because row order in the grid is not part of the expectation.
        ' Administrators appears twice: the share's own entry and its inherited copy on Projects.
        Dim found = Rows(Search("DACL", "trvBasicPermissions", "Full Control"), "User/Group Name", "Access Control Type")
        Assert.Equal({"BUILTIN\Administrators|Allow", "BUILTIN\Administrators|Allow", "CORP\alice|Allow", "CORP\dave|Deny"}, found.OrderBy(Function(s) s).ToArray())
    End Sub

    <Theory>
    <InlineData("DACL", "trvAdvancedPermissions", "CORP\carol")>
    <InlineData("SACL", "trvAuditPermissions", "CORP\Engineers")>
    Public Sub SpecialPermissionSearch_Delete_FindsTheEntryThatHoldsIt(ByVal acl As String, ByVal tree As String, ByVal account As String)
        ' The advanced radio is chosen only for DACL searches; the SACL case ticks the audit tree
        ' directly.
        Assert.Contains(account, Rows(Search(acl, tree, "Delete", acl = "DACL"), "User/Group Name"))
    End Sub

    <Fact>
    Public Sub PermissionSearch_WithFiles_ListsTheFilesEntries()
        ' The files checkbox is ticked so plan.txt's explicit entry is among the rows.
        Assert.Contains("plan.txt|File|CORP\bob", Rows(Search("DACL", "trvBasicPermissions", "Full Control", files:=True), "Folder/File Name", "Object Type", "User/Group Name"))
    End Sub

    ''' <summary>The same on the SQL Server back end (stand-in folder of its own, Windows authentication), whose search writers are the SQL ones.</summary>
    <Fact>
    Public Sub PermissionSearch_WithFiles_OnSqlServer_ListsTheFilesEntries()
        Dim sqlFolder As String = Path.Combine(root, "sql")
        ' Must be set before the tables are checked below.
        Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", sqlFolder)
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
        ADConnectionManager.SQLServerName = "localhost"
        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
        Try
            ' Each of the three stores gets its SQL tables checked before the search writes to
            ' them.
            For Each store In {"DomainList", "Reports", "Power Search"}
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables(store)
            Next
            Assert.Contains("plan.txt|File|CORP\bob", Rows(Search("DACL", "trvBasicPermissions", "Full Control", files:=True), "Folder/File Name", "Object Type", "User/Group Name"))
        Finally
            ' Restored in Finally so later tests run on the MDB back end even if this one fails.
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", Nothing)
        End Try
    End Sub

    ''' <summary>Folders imported from a file and removed; Import again, its file dialog cancelled: nothing is imported.</summary>
    <Fact>
    Public Sub ImportFromFile_CancelledAfterAnEarlierImport_ImportsNothing()
        ' A one-line list holding the share path, fed to the import dialog.
        Dim list As String = Path.Combine(root, "folders.txt")
        File.WriteAllText(list, "\\FS9\Data" & vbCrLf)
        Dim wizard As New frmPowerSearchWizard("DACL")
        wizard.BRSelectionInfoObject = New BuiltinReportSelectionInfo With {.ReportCategory = "Power Search", .IspermissionReport = True, .IsSearchReport = True, .IsDialogCancelled = True}
        wizard.ASACLInfo = New AuditInfoSelection
        wizard.IsInputFromActionPane = False
        wizard.Show()
        Dim folders = Find(Of ListView)(wizard, "lvwFolders")
        ' Two passes: the first imports the list file, the second (Nothing) cancels the dialog.
        For Each chosen In {list, Nothing}
            ' The file dialog (Mono's own form): the file typed and Open, or closed (Cancel).
            Dim dialog As New Timer With {.Interval = 100}
            AddHandler dialog.Tick, Sub()
                                        Dim f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name = "DialogForm")
                                        If f Is Nothing Then Return
                                        dialog.Stop()
                                        If chosen Is Nothing Then f.Close() : Return
                                        ' The exact ComboBox type, excluding subclasses, whose
                                        ' text has no "*" is taken as the file name box; the
                                        ' filter box holds a wildcard pattern.
                                        Controls(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*")).Text = chosen ' File name
                                        ' "&" is removed because it marks the access key in the
                                        ' button text.
                                        Controls(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                                    End Sub
            dialog.Start()
            Find(Of Button)(wizard, "cmdImportFolderUNCPathFromFile").PerformClick()
            If chosen IsNot Nothing Then
                Assert.Equal({"\\FS9\Data"}, folders.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                ' The list is emptied so the cancelled second import can be checked against an
                ' empty list.
                folders.Items(0).Selected = True
                Find(Of Button)(wizard, "cmdRemove").PerformClick()
            End If
        Next
        Assert.Empty(folders.Items)
        wizard.Close()
    End Sub

    ''' <summary>A saved search whose stored row includes users, local and global groups, opened for editing: the wizard has all three account types.</summary>
    <Fact>
    Public Sub SavedSearchOfUsersAndGroups_OpenedForEditing_KeepsTheAccountTypes()
        Dim name As String = "i24 types " & Guid.NewGuid().ToString("N").Substring(0, 4)
        ' The row is written straight into the Power Search database with all three account flags
        ' set to 'Y', and the name is passed as @p0. The database path's backslashes are turned
        ' into forward slashes first.
        Query(StartupHelpers.GObj_DataHandler.DbName("Power Search").Replace("\", "/"), "INSERT INTO tblSearchReports (TaskName, Type, [Inheritance Mode], [User], LocalGroup, GlobalGroup, ReportType) VALUES (@p0, 'N', 0, 'Y', 'Y', 'Y', 'DACL')", name)
        Dim wizard As New frmPowerSearchWizard("DACL")
        wizard.BRSelectionInfoObject = New BuiltinReportSelectionInfo With {.ReportCategory = "Power Search", .IspermissionReport = True, .IsSearchReport = True, .IsDialogCancelled = True}
        wizard.ASACLInfo = New AuditInfoSelection
        wizard.Show()
        wizard.LoadExistingSearch(name)
        Assert.Equal({True, True, True}, {wizard.IsUser, wizard.IsLocalGroup, wizard.IsGlobalGroup})
        wizard.Close()
    End Sub

    ''' <summary>
    ''' Flattens the control tree depth-first, each control followed by all its descendants, so the
    ''' LINQ filters in the dialog handler can reach nested controls.
    ''' </summary>
    Private Shared Function Controls(ByVal owner As Control) As IEnumerable(Of Control)
        Return owner.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function
End Class
