' Tests of part 001's start (NTFSSecurityAuditor.exe started as a process on its own data folder,
' as a user starts it) and of the main window's Reports tree as MainForm builds it from 005's
' report catalogue.
Imports System.Diagnostics
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Mono.Data.Sqlite

Public Class ProgramStartTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID in "N" format is 32 hex digits with no hyphens, so every test instance gets its own
    ''' empty root and runs cannot see each other's files.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "p001a-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The started program makes its data folder under the root it gets from
    ''' SECURITY_COMMON_APPDATA, and every path the assertions check hangs off this folder.
    ''' </summary>
    Private ReadOnly dataFolder As String = Path.Combine(root, "NTFS Security Auditor 2.x")
    ''' <summary>
    ''' CodeBase is a URI, so Uri.LocalPath turns it into a file path; the executable is looked for
    ''' next to the assembly that holds MainForm.
    ''' </summary>
    Private ReadOnly binFolder As String = Path.GetDirectoryName(New Uri(GetType(ReportScheduling.MainForm).Assembly.CodeBase).LocalPath)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' This removes everything the started programs wrote; it is skipped when no start made the
        ' root.
        If Directory.Exists(root) Then Directory.Delete(root, True)
    End Sub

    ''' <summary>
    ''' Returns the first column of each row as text, in the order the reader yields the rows.
    ''' </summary>
    Private Shared Function Query(ByVal file As String, ByVal sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        result.Add(Convert.ToString(reader(0)))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Starts the program on the test's data folder and waits until its startup has made the enumeration store (Initialize, the last step before the main window).</summary>
    Private Function StartUntilMainWindow() As Process
        ' The executable path is quoted so a bin folder with spaces stays one argument to mono;
        ' UseShellExecute must be False for the environment variables below to reach the child.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(binFolder, "NTFSSecurityAuditor.exe") & """") With {.UseShellExecute = False, .WorkingDirectory = binFolder}
        info.EnvironmentVariables("SECURITY_COMMON_APPDATA") = root
        ' MONO_IOMAP=all lets mono resolve the program's Windows-style paths, ignoring case and
        ' accepting backslashes.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim program As Process = Process.Start(info)
        ' The wait ends on whichever comes first: 90 seconds, the process exiting, or
        ' Enumeration.ark appearing; callers then check HasExited to tell an early exit from a
        ' start that reached its main window.
        Dim deadline As Date = Now.AddSeconds(90)
        Do While Now < deadline AndAlso Not program.HasExited AndAlso Not File.Exists(Path.Combine(dataFolder, "Enumeration.ark"))
            Threading.Thread.Sleep(500)
        Loop
        ' The five extra seconds keep the assertions from racing the startup's writes after the
        ' store first appears.
        Threading.Thread.Sleep(5000)
        Return program
    End Function

    Private Shared Sub Close(ByVal program As Process)
        ' WaitForExit makes sure the process has ended before its files are read again or the root
        ' is deleted.
        If Not program.HasExited Then program.Kill()
        program.WaitForExit()
    End Sub

    <Fact>
    Public Sub FirstStart_OnAnEmptyDataFolder_CreatesSettingsAndStores_SecondStartRunsOnThem()
        Dim program As Process = StartUntilMainWindow()
        Dim settingsFile As String = Path.Combine(dataFolder, "Settings", "SQLServerDetails.xml")
        Try
            Assert.False(program.HasExited, "the first start ended before its main window")
            Assert.True(Directory.Exists(Path.Combine(dataFolder, "Export")))
            Dim settings As XDocument = XDocument.Load(settingsFile)
            ' Single fails if the element is missing or repeated, so each default must be written
            ' exactly once.
            Assert.Equal("MDB", settings.Descendants("DATABASE").Single().Value)
            Assert.Equal("0", settings.Descendants("EnumMode").Single().Value)
            ' sqlite_master lists schema objects, so this checks that the table exists, not that
            ' it holds rows.
            Assert.Contains("tblDomains", Query(Path.Combine(dataFolder, "ArkMain.lst"), "SELECT name FROM sqlite_master"))
            Assert.Contains("Y", Query(Path.Combine(dataFolder, "ARKInfo.src"), "SELECT [Property Value] FROM tblCustomPropertySettings WHERE [Property Name] = 'Startup'"))
            Assert.True(File.Exists(Path.Combine(dataFolder, "tmpSchduleInfo.ark")))
            ' CheckMDAC's test database is gone again, so the next start can create it anew.
            Assert.False(File.Exists(Path.Combine(dataFolder, "Test.mdb")))
        Finally
            ' This runs in Finally so the process is stopped even when an assertion fails and the
            ' second start does not meet a running first one.
            Close(program)
        End Try

        ' As after a start that ended before CheckMDAC removed its test database; the .ark stores
        ' go as the main window's close deletes them.
        Dim written As String = File.ReadAllText(settingsFile)
        ' An empty Test.mdb is enough for the second start to meet a leftover file, which it must
        ' remove, as checked below.
        File.WriteAllText(Path.Combine(dataFolder, "Test.mdb"), "")
        ' With the old stores gone, the second wait can only end on an Enumeration.ark that the
        ' second start writes itself.
        For Each store As String In Directory.GetFiles(dataFolder, "*.ark")
            File.Delete(store)
        Next
        program = StartUntilMainWindow()
        Try
            Assert.False(program.HasExited, "the second start ended before its main window")
            ' The settings file must be unchanged, so a second start reads the existing settings
            ' instead of writing its defaults again.
            Assert.Equal(written, File.ReadAllText(settingsFile))
            Assert.False(File.Exists(Path.Combine(dataFolder, "Test.mdb")))
            Assert.True(File.Exists(Path.Combine(dataFolder, "tmpSchduleInfo.ark")))
        Finally
            Close(program)
        End Try
    End Sub

    <Fact>
    Public Sub ReportsTree_HoldsTheCatalogueOf005_UnderBuiltinReports()
        Using main As New ReportScheduling.MainForm()
            ' LoadReportTree is private, so reflection calls it on a form that is built but never
            ' shown.
            GetType(ReportScheduling.MainForm).GetMethod("LoadReportTree", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, Nothing)
            Dim builtin As TreeNode = main.TvwActionStandard.Nodes(0)
            Dim catalogue As New NTFSAuditorManager.Reports()
            ' The catalogue shares the startup's handler, so setting GStr_Tab on that handler
            ' below picks the category that GetReportTitles reads.
            catalogue.GObj_DataHandler = ReportScheduling.StartupHelpers.GObj_DataHandler
            Dim categories As String() = catalogue.GetReportCategories
            ' Only children tagged "BR" count as catalogue categories, and they must come in the
            ' catalogue's order.
            Dim added = builtin.Nodes.Cast(Of TreeNode)().Where(Function(n) CStr(n.Tag) = "BR").ToList()
            Assert.Equal(categories, added.Select(Function(n) n.Text).ToArray())
            Assert.True(builtin.IsExpanded)
            For Each category As TreeNode In added
                Assert.Equal(category.Text.ToLower, category.Name)
                ReportScheduling.StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & category.Text
                Dim titles As String() = catalogue.GetReportTitles
                Assert.Equal(titles.Length, category.Nodes.Count)
                For i As Integer = 0 To titles.Length - 1
                    ' Each title is "text;id", for example "Title;ReportN", which must give a node
                    ' whose Name is "ReportN", whose Text is "Title" and whose Tag is the
                    ' catalogue's description of "ReportN".
                    Dim id As String = titles(i).Split(";"c)(1)
                    Assert.Equal(id, category.Nodes(i).Name)
                    Assert.Equal(titles(i).Split(";"c)(0), category.Nodes(i).Text)
                    Assert.Equal(catalogue.GetReportDescription(id), category.Nodes(i).Tag)
                Next
            Next
            ' The 11 reports are the catalogue's total over all its categories.
            Assert.Equal(11, added.Sum(Function(n) n.Nodes.Count))
            Assert.Equal("Standard Reports", main.TvwActionStandard.Nodes(1).Text.Trim())
        End Using
    End Sub

End Class
