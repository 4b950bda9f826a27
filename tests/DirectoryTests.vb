' Active Directory enumeration mode against slapd (ldap/start-slapd.sh, SECURITY_LDAP_SERVER set):
' domain credentials, the AD computer list, a domain's users and groups, forest enumeration, and
' 009's display-name and e-mail look-ups.
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports NTFSAuditorCommon
Imports NTFSAuditorManager

''' <summary>
''' No setup or cleanup per test beyond the constructor; stores go to the data folder from
''' mGlob.CurrentPath, which all tests share.
''' </summary>
Public Class DirectoryTests
    ''' <summary>
    ''' An account of the directory the LDAP server is started with; the LAB domain is reached with
    ''' its own account in the forest test.
    ''' </summary>
    Private Const User As String = "CORP\Administrator"
    Private Const Password As String = "P@ssw0rd"

    Public Sub New()
        ' A shared setting, so later calls in the process use the MDB back end.
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        ' The data folder, as the program's start makes it.
        Directory.CreateDirectory(mGlob.CurrentPath("", False))
    End Sub

    ''' <summary>Runs an action that may show message boxes; closes each one and returns their count.</summary>
    Private Shared Function ClosingMessageBoxes(ByVal action As Action) As Integer
        ' Counted inside the Tick handler, which captures this local variable.
        Dim count As Integer = 0
        ' A Windows Forms timer ticks on the UI thread only while messages are pumped, in practice
        ' while a modal message box runs its loop; End Using disposes it, which stops the ticks.
        Using closer As New Timer() With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        ' Matched by type name as text; ToList copies the list
                                        ' first, because closing a form changes
                                        ' Application.OpenForms during the loop.
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.GetType().Name = "MessageBoxForm").ToList()
                                            count += 1
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
        ' Zero means the action showed no message box.
        Return count
    End Function

    ''' <summary>
    ''' Runs an action whose progress dialog starts its work when activated: without a window manager
    ''' (xvfb-run) Mono never activates a window, so each shown form is activated as a desktop would.
    ''' </summary>
    Private Shared Sub ActivatingDialogs(ByVal action As Action)
        ' HashSet.Add returns False for a form already seen, so the filter picks each form once.
        Dim activated As New HashSet(Of Form)
        Using activator As New Timer() With {.Interval = 200}
            AddHandler activator.Tick, Sub()
                                           For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible AndAlso activated.Add(o)).ToList()
                                               ' OnActivated is protected, so it is invoked through
                                               ' reflection on the Form type.
                                               GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                                           Next
                                       End Sub
            activator.Start()
            action()
        End Using
    End Sub

    ''' <summary>
    ''' Opens the SQLite file directly, outside the program's own data access.
    ''' </summary>
    Private Shared Function Rows(ByVal file As String, ByVal sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Joins a row's columns with "|", for example "CORP\alice|User";
                        ' Convert.ToString turns a database null into an empty string.
                        result.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) Convert.ToString(reader(i)))))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    <Fact>
    Public Sub DomainCredential_BindsWithTheRightPassword_AndIsRefusedWithAWrongOne()
        ' Filled by MakeBinding through its by-reference argument.
        Dim forest As String = Nothing
        Dim result As Boolean
        ' A successful bind must show no message box and must give the forest's DNS name.
        Assert.Equal(0, ClosingMessageBoxes(Sub() result = ADConnectionManager.MakeBinding("CORP", User, Password, False, Nothing, forest)))
        Assert.True(result)
        Assert.Equal("corp.example.local", forest)
        ' A wrong password and an unknown domain each show exactly one message box and return
        ' False.
        Assert.Equal(1, ClosingMessageBoxes(Sub() result = ADConnectionManager.MakeBinding("CORP", User, "wrong", False, Nothing, forest)))
        Assert.False(result)
        Assert.Equal(1, ClosingMessageBoxes(Sub() result = ADConnectionManager.MakeBinding("NOSUCH", User, Password, False, Nothing, forest)))
        Assert.False(result)
    End Sub

    <Fact>
    Public Sub ADComputerList_FillsTheDomainTree()
        Dim handler As New DataHandler() With {.GStr_Path = mGlob.CurrentPath("", True)}
        handler.CheckDb("DomainList")
        ' Run on tblADServers in ARKMain.lst before the fill below.
        mGlob.Zap("tblADServers", mGlob.CurrentPath("ARKMain.lst", True), "")
        Dim tree As New TreeView()
        Dim domainNode As TreeNode = tree.Nodes.Add("CORP")
        ' The domain node gets a placeholder child before the fill.
        domainNode.Nodes.Add("Loading...")
        ' Queries the directory for CORP's computers and must return True; AddNodes then builds
        ' the child nodes under the domain.
        Assert.True(ADConnectionManager.GetADComputersInDomain(User, Password, False, tree, domainNode, False, ""))
        mGlob.AddNodes(tree, domainNode, False, "")
        ' Flattens two levels into "group\host" paths, such as the DC group text followed by
        ' "\DC01".
        Dim hosts = domainNode.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)().Select(Function(h) n.Text & "\" & h.Text)).ToList()
        ' Sorted so the check does not depend on the order in which hosts arrive.
        Assert.Equal({mGlob.DC_TEXT & "\DC01", mGlob.WK_TEXT & "\FS01", mGlob.WK_TEXT & "\WS01"}, hosts.OrderBy(Function(h) h).ToArray())
    End Sub

    <Fact>
    Public Sub CollectUsersAndGroups_StoresTheDomainsAccounts()
        ' GStr_Interactive set to "N" for this handler.
        Dim handler As New DataHandler() With {.GStr_Path = mGlob.CurrentPath("", True), .GStr_Interactive = "N"}
        handler.CheckDb("Enumerator")
        Dim store As String = mGlob.CurrentPath("Enumeration.ark", True)
        Dim enumerator As New Enumerator() With {.GObj_DataHandler = handler}
        Dim result As Boolean
        ' The enumeration runs from a progress dialog that starts its work on activation, hence
        ' the wrapper.
        ActivatingDialogs(Sub() result = enumerator.CollectUsersAndGroups("DC01", "CORP", User, Password, True))
        Assert.True(result)
        ' ServerName is stored with a leading "\\", so the filter must include it.
        Dim accounts = Rows(store, "SELECT [Account Name], [Account Type] FROM tblDCAllAccounts WHERE ServerName = '\\DC01'")
        Assert.Contains("CORP\alice|User", accounts)
        Assert.Contains("CORP\Finance|Group", accounts)
        Assert.Contains("CORP\Domain Admins|Group", accounts)
        ' objectClass=user also finds the computer accounts; they are stored as users.
        Assert.Contains("CORP\DC01$|User", accounts)
        ' Only accounts of the domain asked for are stored, none from the LAB domain.
        Assert.DoesNotContain(accounts, Function(a) a.StartsWith("LAB\"))
    End Sub

    <Fact>
    Public Sub ForestEnumeration_ListsTheForestsDomains()
        Dim domains As Dictionary(Of String, String) = Nothing, labDomains As Dictionary(Of String, String) = Nothing
        Assert.Equal(0, ClosingMessageBoxes(Sub()
                                                ' Both forest look-ups run inside one wrapper, so
                                                ' neither of them may show a message box.
                                                domains = ADConnectionManager.GetADDomainListUsingForestName("", False, "corp.example.local", User, Password, False)
                                                labDomains = ADConnectionManager.GetADDomainListUsingForestName("", False, "lab.example.local", "LAB\tester", Password, False)
                                            End Sub))
        Assert.Equal({"CORP"}, domains.Keys.ToArray())
        Assert.Equal("corp.example.local", domains("CORP"))
        Assert.Equal({"LAB"}, labDomains.Keys.ToArray())
    End Sub

    <Fact>
    Public Sub ForestAddedWithTheCurrentLogon_KeepsTheUsersProfilePassword()
        ' Stores a profile under the current user's name; the Finally block deletes the generic
        ' stored credential even if an assertion fails.
        Assert.True(ProfileManagment.AddProfile(My.User.Name, Password))
        Try
            Using form As New frmAddDomainsFromForest()
                ' Connecting as the current logon.
                form.chkConnectas.Checked = True
                form.txtDomainName.Text = "corp.example.local"
                Assert.Equal(0, ClosingMessageBoxes(Sub() form.ConnectToDCWithUpdater()))
            End Using
            ' The connect must leave the stored profile's password as it was.
            Assert.Equal(Password, ProfileManagment.GetPasswordForProfile(My.User.Name))
        Finally
            Pelvera.Office.Application.WindowsManagement.StoredCredential.Delete(My.User.Name, Pelvera.Office.Application.WindowsManagement.StoredCredentialType.Generic)
        End Try
    End Sub

    <Fact>
    Public Sub ADLookup_GivesDisplayNamesAndEMailAddresses()
        Dim lookup As New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", "", mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
        ' A value that differs from any result, so the assertion shows the call overwrote it.
        Dim address As String = "unchanged"
        lookup.GetEMailAddressForADObjects("Alice Archer", address)
        Assert.Equal("alice@corp.example.local", address)
        ' For the group the look-up gives the same address as for alice.
        lookup.GetEMailAddressForADObjects("Finance", address)
        Assert.Equal("alice@corp.example.local", address)
        ' Names are separated by "; "; a name with a match is replaced by its display name and one
        ' without a match is left as typed.
        Using box As New RichTextBox() With {.Text = "bob; nobody"}
            lookup.GetDisplayNames(box)
            Assert.Equal("Bob Baker; nobody", box.Text)
        End Using
    End Sub

End Class
