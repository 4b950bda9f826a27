' Turns the wizard's tree selections into the server, domain, credential and account lists that a
' scheduled report runs against, and stores them in _reportSelection before the form closes.
' GetTreeElements is the single entry point; which lists it fills depends on the chosen
' enumeration level, the connection manager's enumeration mode (BrowserService or
' ActiveDirectory), and the report key. Each list grows one slot at a time alongside a counter
' field (_checkedServerCount for domains, _checkedNodeTotal for servers), and each list is handed
' to ADTableZap and, in some paths, SaveReportConfiguration. ClearCollection empties a VB
' Collection and releases the caller's reference.
Option Strict Off

Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Pelvera.Office.Application
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports Microsoft.VisualBasic.Compatibility
Namespace NTFSAUDITOR
Partial Public Class frmBRWizard
	Inherits System.Windows.Forms.Form
#Region "Treeview Functionality"
	'GetTreeElements gets the servers, accounts in Treeview which are selected
	Public Sub GetTreeElements()
        ' Any failing statement is skipped and the next one runs, so a failed lookup leaves an
        ' empty slot instead of aborting; the redraw unlock and Close calls further down still
        ' run.
        On Error Resume Next

        Dim IsGroupsRequired As Boolean
        Dim GetDomainNodeCounter As Short
        Dim GetTreeElementCounter As Short
        Dim objReports As Object
        'Array holds Domain Name
        Dim Strarrdomainname(0) As String
        Dim varAccount As String
        Dim treeViewString As String
        Dim domainnodes As TreeNode
        Dim Node As TreeNode
        Dim GArrDomainServerName As Object
        Dim GArrDomainName As Object
        Dim domServerPassword As Object
        Dim domServerUserName As Object
        ' Stays Nothing unless at least one account node is checked; the test after the accounts
        ' loop relies on that.
        Dim arrAccounts() As String = Nothing
        ' Maps a server to its domain name for checked servers found under unchecked domains; the
        ' dictionary keys keep a server from being listed twice.
        Dim colNodes As Dictionary(Of String, String)
        'An Object Variable Holds the collection of servers
        Dim GArrServerName As Object = Nothing
        Dim GArrPassword As Object
        Dim GArrUserName As Object = Nothing
        GArrPassword = Nothing
        GArrDomainName = Nothing
        domServerUserName = Nothing
        domServerPassword = Nothing
        GArrDomainServerName = Nothing
        colNodes = New Dictionary(Of String, String)
        ' Fill in the tree controls.
        Refresh()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim domPassword As String
        Dim domUser As String
        Dim DomainMachines As Dictionary(Of String, String)
        Dim srvDomain As String
        Dim server As String
        Dim srvPass As String
        Dim srvUser As String
        Dim strDomName As String
        Dim strServer As String
        Dim selPass As String
        Dim selUser As String
        Dim domainPass As String
        Dim domainUser As String
        Dim AllDomainMachines As Dictionary(Of String, String)
        Dim allServerDomain As String
        Dim allServer As String
        Dim allServerPass As String
        Dim allServerUser As String
        Dim acctDomPass As String
        Dim acctDomUser As String
        Dim _self As New IntPtr(Handle.ToInt32())
        ' Window redraw is locked with the form handle while the lists are built; every exit path
        ' below unlocks it by passing 0.
        ReportScheduling.DatabaseHelper.LockWindowUpdate(_self.ToInt32())
        If optDomServers2.Checked Then
            'If Enumeration level is server level
            _checkedNodeTotal = 0 'intilises the counter

            _checkedServerCount = 0 'intilises the counter

            ' Whether domain servers are included decides which helper fills the server and domain
            ' lists by reference, together with both counters.
            If Not _includeDomainServers Then
                'To get servers from the treeview
                GetProfCompForNotDomReports(GArrServerName, GArrDomainName, _checkedNodeTotal, _checkedServerCount, GArrUserName, GArrPassword)
            Else
                GetDomServerForEnumeration(GArrServerName, GArrDomainName, GArrDomainServerName, _checkedNodeTotal, _checkedServerCount, domServerUserName, domServerPassword, GArrUserName, GArrPassword)
            End If

        ElseIf optDomServers1.Checked Then
            'If Enumeration level is Domain Level
            _checkedServerCount = 0 'intilises the counter

            _checkedNodeTotal = 0
            ' Every list here follows one rule: with counter n the upper bound is n, entries sit
            ' at 0 to n-1, and one trailing slot stays empty. For example, after two servers
            ' _checkedNodeTotal is 2 and GArrServerName has three elements, of which indexes 0 and
            ' 1 are filled. These first ReDims give each list one empty element before any node is
            ' read.
            ReDim Preserve GArrServerName(_checkedNodeTotal) 'reDims Array based on TreeView Checked Nodes.

            ReDim Preserve GArrDomainName(_checkedServerCount)
            ReDim Preserve domServerUserName(_checkedServerCount)
            ReDim Preserve domServerPassword(_checkedServerCount)
            ReDim Preserve GArrUserName(_checkedNodeTotal)
            ReDim Preserve GArrPassword(_checkedNodeTotal)

            'Node starts from the Rootnode of the treeview
            Node = tvwDomServers.Nodes.Item(0)
            GetTreeElementCounter = 0
            GetDomainNodeCounter = 0
            'Loops the treeview Nodes until the value of node variable is nothing
            Do While Not Node Is Nothing
                ' The first child is taken before the checked test so the Else branch can walk
                ' this domain's servers.
                domainnodes = Node.FirstNode
                'A checked domain node is counted unless it is an inaccessible domain
                If Node.Checked AndAlso Node.ImageKey <> "domainerror" Then
                    ' For Report1 and Report4 a checked domain adds nothing here, and because the
                    ' Else branch is not taken its child servers are not scanned either.
                    If _reportSelection.ReportKey = "Report1" Or _reportSelection.ReportKey = "Report4" Then 'Report1 & 4 are Domain based reports
                    ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        'Domain counter is incremented by 1
                        _checkedServerCount = _checkedServerCount + 1

                        ReDim Preserve GArrDomainName(_checkedServerCount)
                        ReDim Preserve domServerUserName(_checkedServerCount)
                        ReDim Preserve domServerPassword(_checkedServerCount)
                        domUser = String.Empty
                        domPassword = String.Empty
                        ' Domain name and credentials share index _checkedServerCount - 1, so the
                        ' three domain lists stay aligned.
                        GArrDomainName(_checkedServerCount - 1) = Node.Text
                        GetDomainNodeCounter = GetDomainNodeCounter + 1

                        'Storing the user name and password of the domain
                        NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(Node.Text, domUser, domPassword)
                        domServerUserName(_checkedServerCount - 1) = domUser
                        domServerPassword(_checkedServerCount - 1) = domPassword

                    ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                        'Following code is excuted If Logged On is all in domain
                        DomainMachines = New Dictionary(Of String, String)
                        ' The dictionary passed in is replaced by the manager's shared
                        ' DomainMachines property, so that property must hold this domain's
                        ' machines once the call returns.
                        NTFSAuditorCommon.ADConnectionManager.ShowStatusForAllDomains(Node.Text, DomainMachines)
                        DomainMachines = NTFSAuditorCommon.ADConnectionManager.DomainMachines
                        ' For these reports the checked domain's servers go to the domain-server list.
                        If _reportSelection.ReportKey = "Report2" Or _reportSelection.ReportKey = "Report3" Or _reportSelection.ReportKey = "Report5" Or _reportSelection.ReportKey = "Report6" Or _reportSelection.ReportKey = "Report7" Then
                            ' The helper takes the counters by reference and appends this domain's
                            ' servers to the domain-server list.
                            GetAllInDomainServersFormat(Node.Text, GArrServerName, GArrDomainName, GArrDomainServerName, _checkedNodeTotal, _checkedServerCount, domServerUserName, domServerPassword, GArrUserName, GArrPassword)
                        Else
                            For Each server In DomainMachines.Keys
                                'Increments Servercounter by 1
                                _checkedNodeTotal = _checkedNodeTotal + 1

                                ReDim Preserve GArrServerName(_checkedNodeTotal)
                                ReDim Preserve GArrUserName(_checkedNodeTotal)
                                ReDim Preserve GArrPassword(_checkedNodeTotal)
                                srvUser = String.Empty
                                srvDomain = String.Empty
                                srvPass = String.Empty
                                ' Machines get the UNC prefix, e.g. FS01 becomes \\FS01; the
                                ' dictionary value is the machine's domain, which is used to look
                                ' up the credentials.
                                GArrServerName(_checkedNodeTotal - 1) = ("\\" + server)
                                'Domain name of the machine
                                DomainMachines.TryGetValue(server, srvDomain)
                                NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(srvDomain, srvUser, srvPass)
                                GArrUserName(_checkedNodeTotal - 1) = srvUser
                                GArrPassword(_checkedNodeTotal - 1) = srvPass
                            Next
                        End If
                    End If
                Else
                    ' Reached for unchecked domains and for domains shown with the domainerror
                    ' image; only their individually checked servers are collected.
                    Do While Not (domainnodes Is Nothing) 'Inner Node
                        ' Gather the servers that were checked into their respective domain tables.
                        GetSelectedServersInTreeView(domainnodes, colNodes)
                        domainnodes = domainnodes.NextNode
                    Loop
                End If

                Node = Node.NextNode
            Loop

            ' Servers from colNodes are appended after any servers expanded from whole domains,
            ' using the same trailing-slot rule.
            If colNodes.Count > 0 Then 'Inserts the records from colNodes Collection to Machines list if Count of the Collection is > 0

                For Each strServer In colNodes.Keys
                    _checkedNodeTotal = _checkedNodeTotal + 1 'Increments Servercounter by 1

                    ReDim Preserve GArrServerName(_checkedNodeTotal)
                    ReDim Preserve GArrUserName(_checkedNodeTotal)
                    ReDim Preserve GArrPassword(_checkedNodeTotal)

                    selUser = String.Empty
                    selPass = String.Empty
                    strDomName = String.Empty
                    GArrServerName(_checkedNodeTotal - 1) = strServer

                    colNodes.TryGetValue(strServer, strDomName)
                    NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(strDomName, selUser, selPass)
                    GArrUserName(_checkedNodeTotal - 1) = selUser
                    GArrPassword(_checkedNodeTotal - 1) = selPass

                Next
            End If

            ' The working tables get the scope: in the all-in-domain login mode reports 2, 3, 5,
            ' 6 and 7 use the domain-server list and the others the server list; in browser mode
            ' the ticked domains and servers.
            If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then 'AllInDomain based Login

                If _reportSelection.ReportKey = "Report2" Or _reportSelection.ReportKey = "Report3" Or _reportSelection.ReportKey = "Report5" Or _reportSelection.ReportKey = "Report6" Or _reportSelection.ReportKey = "Report7" Then
                    ' Reports 2, 3, 5, 6 and 7 take their scope from the domain-server list, and
                    ' the other reports from the plain server list.
                    ADTableZap(GArrDomainServerName)
                Else  'If the report is generated based on servername
                    ADTableZap(GArrServerName)

                End If
            Else
                ADTableZap(GArrDomainName)
                ' In browser mode only the domain list is prepared, and the server list gathered
                ' from individual nodes is saved with the report configuration.
                SaveReportConfiguration(_reportSelection.ReportKey, False, GArrServerName)
            End If
        Else
            'Following code is excuted if Enumeration level is neither server nor Domain Level option
            _checkedNodeTotal = 0
            _checkedServerCount = 0
            ' This level visits every top-level node whether it is checked or not, so every listed
            ' domain is in scope.
            Node = tvwDomServers.Nodes.Item(0)
            Do While Not Node Is Nothing
                ' Without domain servers, browser mode records the domain and Active Directory
                ' mode expands every machine. With domain servers, Report1 and Report4 record only
                ' the domain name and the other reports go through the domain-server helper.
                If Not _includeDomainServers Then
                    If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        'Domain Counter will be incremented by 1
                        _checkedServerCount = _checkedServerCount + 1

                        ReDim Preserve GArrDomainName(_checkedServerCount)
                        GArrDomainName(_checkedServerCount - 1) = Node.Text

                        ReDim Preserve domServerUserName(_checkedServerCount)
                        ReDim Preserve domServerPassword(_checkedServerCount)
                        domainUser = String.Empty
                        domainPass = String.Empty
                        NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(Node.Text, domainUser, domainPass)
                        domServerUserName(_checkedServerCount - 1) = domainUser
                        domServerPassword(_checkedServerCount - 1) = domainPass

                    ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then

                        ' As above, the fresh dictionary is replaced by the manager's shared
                        ' DomainMachines after the status call.
                        AllDomainMachines = New Dictionary(Of String, String)
                        'storing all the servers in a dictonary
                        NTFSAuditorCommon.ADConnectionManager.ShowStatusForAllDomains(Node.Text, AllDomainMachines)

                        AllDomainMachines = NTFSAuditorCommon.ADConnectionManager.DomainMachines
                        For Each allServer In AllDomainMachines.Keys
                            _checkedNodeTotal += 1
                            ReDim Preserve GArrServerName(_checkedNodeTotal)
                            ReDim Preserve GArrUserName(_checkedNodeTotal)
                            ReDim Preserve GArrPassword(_checkedNodeTotal)

                            allServerUser = String.Empty
                            allServerDomain = String.Empty
                            allServerPass = String.Empty
                            GArrServerName(_checkedNodeTotal - 1) = ("\\" + allServer)
                            AllDomainMachines.TryGetValue(allServer, allServerDomain)
                            NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(allServerDomain, allServerUser, allServerPass)

                            GArrUserName(_checkedNodeTotal - 1) = allServerUser
                            GArrPassword(_checkedNodeTotal - 1) = allServerPass
                        Next

                    End If

                ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    'Domain Counter will be incremented by 1
                    _checkedServerCount = _checkedServerCount + 1
                    ReDim Preserve GArrDomainName(_checkedServerCount)
                    GArrDomainName(_checkedServerCount - 1) = Node.Text

                    ReDim Preserve domServerUserName(_checkedServerCount)
                    ReDim Preserve domServerPassword(_checkedServerCount)
                    acctDomUser = String.Empty
                    acctDomPass = String.Empty
                    NTFSAuditorCommon.ADConnectionManager.GetUserNamePasswordForDomain(Node.Text, acctDomUser, acctDomPass)
                    domServerUserName(_checkedServerCount - 1) = acctDomUser
                    domServerPassword(_checkedServerCount - 1) = acctDomPass

                ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    If _reportSelection.ReportKey = "Report1" Or _reportSelection.ReportKey = "Report4" Then
                        ' Only the name is added here, so domServerUserName and domServerPassword
                        ' are not extended for these domains.
                        _checkedServerCount = _checkedServerCount + 1
                        ReDim Preserve GArrDomainName(_checkedServerCount)
                        GArrDomainName(_checkedServerCount - 1) = Node.Text
                    Else
                        GetAllInDomainServersFormat(Node.Text, GArrServerName, GArrDomainName, GArrDomainServerName, _checkedNodeTotal, _checkedServerCount, domServerUserName, domServerPassword, GArrUserName, GArrPassword)
                    End If
                End If
                Node = Node.NextNode
            Loop

            ' In BrowserService mode, tables are prepared only for lists that received at
            ' least one entry.
            If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                ' A zero counter means that list never received an entry, so no table is prepared
                ' for it.
                If _checkedServerCount > 0 Then
                    ADTableZap(GArrDomainName)
                End If
                If _checkedNodeTotal > 0 Then
                    ADTableZap(GArrServerName)
                End If
            ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                ' The mode test repeats the enclosing ElseIf and is always true here, so the
                ' report key alone picks the list.
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And Not (_reportSelection.ReportKey = "Report1" Or _reportSelection.ReportKey = "Report4") Then
                    If _reportSelection.ReportKey = "Report2" Or _reportSelection.ReportKey = "Report3" Or _reportSelection.ReportKey = "Report5" Or _reportSelection.ReportKey = "Report6" Or _reportSelection.ReportKey = "Report7" Then
                        ADTableZap(GArrDomainServerName)
                    Else
                        ADTableZap(GArrServerName)
                    End If
                ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory And (_reportSelection.ReportKey = "Report1" Or _reportSelection.ReportKey = "Report4") Then
                    ADTableZap(GArrDomainName)
                End If
            End If
        End If
        ' The late-bound Reports object shares the startup data handler, whose tab name becomes
        ' e.g. "Reports-Report3" before the criteria check.
        objReports = New NTFSAuditorManager.Reports
        objReports.GObj_DataHandler = ReportScheduling.StartupHelpers.GObj_DataHandler
        ReportScheduling.StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey
        ' When criteria are required, the accounts tree must supply at least one checked account
        ' or the form stays open.
        IsGroupsRequired = objReports.IsCriteriaRequiredToCollect(_reportSelection.ReportKey)
        If IsGroupsRequired Then
            ' Verify the accounts treeview was checked or unchecked. Items must be checked.
            GetDomainNodeCounter = 0 'intilises the counter

            ' Only top-level account nodes are examined.
            For GetTreeElementCounter = 0 To tvwAccounts.Nodes.Count - 1
                varAccount = ""

                If tvwAccounts.Nodes(GetTreeElementCounter).Checked Then
                    'Redim the accountlist
                    ReDim Preserve arrAccounts(GetDomainNodeCounter + 1)
                    'treeViewString is stored with Treeview tag
                    treeViewString = tvwAccounts.Nodes(GetTreeElementCounter).Tag

                    ' With an empty tag the whole node text is kept and prefixed with "..".
                    ' Otherwise the text after the first backslash is prefixed with the tag, so
                    ' "CORP\Admins" keeps "Admins".
                    If treeViewString = "" Then
                        varAccount = tvwAccounts.Nodes(GetTreeElementCounter).Text

                    Else
                        'The account follows the backslash
                        varAccount = Mid(tvwAccounts.Nodes(GetTreeElementCounter).Text, InStr(tvwAccounts.Nodes(GetTreeElementCounter).Text, "\") + 1)

                    End If

                    'If the treeViewString is empty then
                    'the account is prefixed with ".." else
                    'it is prefixed with the tag.
                    arrAccounts(GetDomainNodeCounter) = IIf(treeViewString = "", ".." & varAccount, treeViewString & varAccount)

                    '"D" for domain based
                    If VB.Left(treeViewString, "1") = "D" Then
                        ' A tag starting with D replaces the scope gathered from the server tree
                        ' with this account's domain; the counters are reset to match.
                        _checkedServerCount = 0 'intilises the counter

                        _checkedNodeTotal = 0
                        ' The domain is the text before the first backslash, e.g. "CORP\Admins"
                        ' gives "CORP".
                        Strarrdomainname(0) = Mid(tvwAccounts.Nodes(GetTreeElementCounter).Text, 1, InStr(tvwAccounts.Nodes(GetTreeElementCounter).Text, "\") - 1)
                        Strarrdomainname(0) = GetDomainControllerName(Strarrdomainname(0))

                        ' Under Option Strict Off a nonzero length counts as True; a blank
                        ' controller name falls back to a domain-only scope.
                        If Len(Trim(Strarrdomainname(0))) Then
                            _checkedNodeTotal = 1 'intilises the counter

                            ' ReDim without Preserve drops the servers collected earlier, so the
                            ' last checked D- or S-tagged account decides the scope.
                            ReDim GArrServerName(0)
                            GArrServerName(0) = "\\" + Strarrdomainname(0)
                            SaveReportConfiguration(_reportSelection.ReportKey, False, GArrServerName)
                        Else
                            _checkedServerCount = 1 'intilises the counter

                            _checkedNodeTotal = 0 'intilises the counter

                            ' Bound 1 gives two elements for a counter of 1, which keeps the
                            ' trailing-slot rule.
                            ReDim GArrDomainName(_checkedServerCount)

                            GArrDomainName(0) = Mid(tvwAccounts.Nodes(GetTreeElementCounter).Text, 1, InStr(tvwAccounts.Nodes(GetTreeElementCounter).Text, "\") - 1)
                            SaveReportConfiguration(_reportSelection.ReportKey, False, GArrDomainName)
                        End If
                    ElseIf VB.Left(treeViewString, "1") = "S" Then
                        'Check if tree node is server
                        _checkedServerCount = 0 'intilises the counter

                        ' A tag starting with S scopes the report to the single server named
                        ' before the backslash, e.g. "FS01\Users" gives \\FS01.
                        _checkedNodeTotal = 1 'intilises the counter

                        ReDim GArrServerName(0)

                        GArrServerName(0) = "\\" + Mid(tvwAccounts.Nodes(GetTreeElementCounter).Text, 1, InStr(tvwAccounts.Nodes(GetTreeElementCounter).Text, "\") - 1)
                        SaveReportConfiguration(_reportSelection.ReportKey, False, GArrServerName)
                    End If

                    ' Counts every checked account, whatever its tag, and sets the next
                    ' arrAccounts index.
                    GetDomainNodeCounter = GetDomainNodeCounter + 1
                End If

            Next

            ' With no checked account the form stays open, redraw is unlocked and _reportSelection
            ' is left unchanged.
            If Not arrAccounts Is Nothing Then
                'load Information

                _reportSelection.DomainCounter = (_checkedServerCount)

                ' The counters carry entry counts, which are one less than the array lengths
                ' because of the trailing slot.
                _reportSelection.ServerCounter = (_checkedNodeTotal)

                _reportSelection.GroupsRequired = True
                _reportSelection.DomainList = GArrDomainName ' Holds domain list collection
                _reportSelection.ServerList = GArrServerName ' Holds the Servers list
                _reportSelection.GroupsList = arrAccounts ' Holds the accounts list
                _reportSelection.IsDialogCancelled = False
                _reportSelection.DomainUserNameList = domServerUserName
                _reportSelection.DomainPasswordList = domServerPassword
                _reportSelection.ServerUserNameList = GArrUserName
                _reportSelection.ServerPasswordList = GArrPassword
                ReportScheduling.DatabaseHelper.LockWindowUpdate(0)

                ' The form closes only after every selection field is filled.
                Me.Close()
            Else
                ReportScheduling.DatabaseHelper.LockWindowUpdate(0)
            End If
        Else
            ' Without account criteria the form always closes, and GroupsList receives Nothing
            ' because arrAccounts is never assigned on this path.
            _reportSelection.DomainCounter = (_checkedServerCount)

            _reportSelection.ServerCounter = (_checkedNodeTotal)
            _reportSelection.DomainUserNameList = domServerUserName
            _reportSelection.DomainPasswordList = domServerPassword
            _reportSelection.ServerUserNameList = GArrUserName
            _reportSelection.ServerPasswordList = GArrPassword
            _reportSelection.GroupsRequired = False
            _reportSelection.DomainList = GArrDomainName
            _reportSelection.ServerList = GArrServerName
            _reportSelection.GroupsList = arrAccounts ' Holds the accounts list
            _reportSelection.IsDialogCancelled = False
            ReportScheduling.DatabaseHelper.LockWindowUpdate(0)

            Me.Close()
        End If

        ' Runs after Close as well; it copies the report's merge-column setting into the shared
        ' sort flag.
        ReportScheduling.StartupHelpers.gblnSortColumn2 = objReports.MergeColumn2

        objReports = Nothing
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ' Only the local variables are cleared; _reportSelection still refers to the arrays
        ' assigned above.
        GArrServerName = Nothing
        GArrDomainName = Nothing

    End Sub

#End Region

	''' <summary>
	''' Does nothing for Nothing; otherwise it empties the collection and clears the caller's
	''' variable through ByRef.
	''' </summary>
	Private Sub ClearCollection(ByRef col As Collection)
		If Not col Is Nothing Then
			Do While col.Count > 0
				' VB Collections are 1-based, so repeatedly removing item 1 empties the collection
				' from the front.
				col.Remove(1)
			Loop
			' Because col is ByRef, the caller's variable itself is set to Nothing, not just this
			' parameter.
			col = Nothing
		End If
	End Sub

	Private Sub ResetFlag(ByRef flag As Boolean)
	End Sub
End Class
End Namespace
