' Populates WinForms tree and list views with scan-profile, domain, computer and account data that
' helper calls load from saved profiles and a database.
' FillTreeWithScanProfileComputersWithDomains builds a "Scan Profiles (Computers)" branch nested
' profile > domain > computer. FillTreeWithComputersEXForUSERS chooses between browser-service and
' Active Directory enumeration before adding computer nodes.
' LoadAccountsListForScanProfilePowerExport reads account names for one task and report. Both tree
' fillers freeze window painting with LockWindowUpdate and set the shared Processing flag on
' entry, and reset both on their normal exit.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.text
Imports Microsoft.Win32

Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' Used both as the key and as the Tag of the placeholder child placed under each scan computer
    ''' node, so the node shows an expand glyph and the placeholder can be found by key.
    ''' </summary>
    Public Const USER_TAG As String = "#USER_NAME#"

    ''' <summary>
    ''' Nodes are looked up by key before being added, so calling again without AB_Forced merges
    ''' into the existing tree instead of duplicating branches. Profiles come from GetSavedProfiles,
    ''' domains from GetDomainListForScanProfile and computers from GetComputerListForScanProfile,
    ''' all through ByRef output arrays.
    ''' </summary>
    Public Sub FillTreeWithScanProfileComputersWithDomains(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False, Optional ByRef ShowLine As Boolean = False)
        Dim iProfile As Short
        Dim profileNode As TreeNode
        Dim rootNode As New TreeNode
        profileNode = New TreeNode
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' The form's handle is passed so that repainting stays frozen while many nodes are added;
        ' the LockWindowUpdate(0) at the end releases it.
        LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32())
        Dim profiles As Object = Nothing
        Processing = True
        ' Without AB_Forced the existing nodes stay, and the ContainsKey checks below prevent
        ' repeated branches.
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If
        ATTreeView.ImageList = My.Forms.MainForm.img16by16
        Dim profileName As String
        Dim computerInfo, computers, domains, domainInfo As Object
        Dim iDomain, iComputer As Integer
        Dim computerNode As TreeNode

        ' The root node is styled only when AddRootTreeNode reports success. A form named
        ' frmChooseComputers sees the label "Enterprise" in place of the resource text.
        If ABWithRoot AndAlso AddRootTreeNode(ATTreeView, StartupHelpers.GObj_DataHandler.GStr_Resource, rootNode, "net") Then
            If ATTreeView.FindForm().Name = "frmChooseComputers" Then
                rootNode.Text = "Enterprise"
            End If
            rootNode.ForeColor = SystemColors.Highlight
            rootNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
            rootNode.Text &= String.Empty
        End If
        ' Shared state that is cleared on every fill.
        DomainProfileName = String.Empty
        ' The fixed key "SCANROOTSlash" is the anchor that every later lookup in this method goes
        ' through.
        If Not ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
            ATTreeView.Nodes.Add("SCANROOTSlash", "Scan Profiles (Computers)")
            ATTreeView.Nodes("SCANROOTSlash").ImageKey = "dots"
            ATTreeView.Nodes("SCANROOTSlash").SelectedImageKey = "dots"
            ATTreeView.Nodes("SCANROOTSlash").NodeFont = New Font("Tahoma", 8.0F, FontStyle.Bold)
            ATTreeView.Nodes("SCANROOTSlash").Text &= String.Empty
        End If
        ' The first argument is the log file path and the second is the data folder path, the same
        ' pair passed to the domain and computer lookups.
        If DomainTreeForms.DomainScanFunctions.GetSavedProfiles(profiles, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True)) Then
            ' When loading succeeds but returns no profiles, a single keyed placeholder is added;
            ' the key check keeps repeated calls from stacking placeholders.
            If profiles Is Nothing AndAlso Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
            End If
            If profiles IsNot Nothing Then
            For iProfile = 0 To UBound(profiles, 1)
                ' Outputs are reset for each profile, so a lookup that leaves them unassigned
                ' yields Nothing rather than the previous profile's arrays.
                computers = Nothing
                domains = Nothing
                domainInfo = Nothing
                computerInfo = Nothing
                profileName = String.Empty
                profileName = profiles(iProfile)
                ' A profile is skipped when the domain lookup returns False or hands back no
                ' array.
                If DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(profileName, domains, domainInfo, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) AndAlso Not IsNothing(domains) Then
                    For iDomain = 0 To UBound(domains, 1)
                        If DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(profileName, domains(iDomain), computers, computerInfo, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) AndAlso Not IsNothing(computers) Then
                            ' Nodes are created only when ABWithRoot is False. For profile "P1",
                            ' domain "D1" and computer "C1", the path is SCANROOTSlash > P1 > D1 >
                            ' C1 > #USER_NAME#, each level keyed by its own name.
                            For iComputer = 0 To UBound(computers, 1)
                                If Not ABWithRoot Then
                                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey(profiles(iProfile)) Then
                                        ' Profile nodes use AStr_SelPict for both the normal and
                                        ' the selected image. Domain nodes below get no image key
                                        ' of their own.
                                        profileNode = ATTreeView.Nodes("SCANROOTSlash").Nodes.Add(profiles(iProfile), profiles(iProfile), AStr_SelPict, AStr_SelPict)
                                    End If
                                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes(profiles(iProfile)).Nodes.ContainsKey(domains(iDomain)) Then
                                        ATTreeView.Nodes("SCANROOTSlash").Nodes(profiles(iProfile)).Nodes.add(domains(iDomain), domains(iDomain))
                                    End If
                                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes(profiles(iProfile)).Nodes(domains(iDomain)).Nodes.ContainsKey(computers(iComputer)) Then
                                        computerNode = New TreeNode
                                        computerNode = ATTreeView.Nodes("SCANROOTSlash").Nodes(profiles(iProfile)).Nodes(domains(iDomain)).Nodes.Add(computers(iComputer), computers(iComputer))
                                        ' The "scanserver" tag marks this node as a computer taken
                                        ' from a scan profile.
                                        computerNode.Tag = "scanserver"
                                        computerNode.Nodes.Add(USER_TAG, "Searching for users.....")
                                        computerNode.Nodes(USER_TAG).Tag = USER_TAG
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            End If
        ElseIf profiles Is Nothing AndAlso Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
            ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
            ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
        End If
        ' With a root, the root is expanded and selected; otherwise only the scan-profile branch
        ' is expanded.
        If ABWithRoot Then
            If rootNode IsNot Nothing Then
                rootNode.Expand()
                ATTreeView.SelectedNode = rootNode
            End If
        ElseIf ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
            ATTreeView.Nodes("SCANROOTSlash").Expand()
        End If
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Adds each distinct "Account Name" stored in tblAccountsList for the given task and report to
    ''' objListView. The list is not cleared first, so earlier items stay.
    ''' </summary>
    Public Sub LoadAccountsListForScanProfilePowerExport(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim bConnected As Boolean
        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        bConnected = False
        Dim bOpened As Boolean = False
        Try
            ' BackEndDatabase MDB uses late-bound ADODB objects; any other value uses the Ex helpers
            ' and a table name prefixed with strResName, e.g. "R1" gives [R1tblAccountsList].
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                conn = CreateObject("ADODB.Connection")
                bConnected = OpenConnection(conn, strDBName)
            Else
                bConnected = OpenDBConnectionEx(conn, strDBName)
            End If
            If bConnected Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    rs = CreateObject("ADODB.Recordset")
                    ' The MDB path opens a forward-only recordset because the rows are read once,
                    ' in order.
                    bOpened = OpenRecordSet(rs, "Select * from [tblAccountsList] where [TaskName]=" & Quotes(strTaskName) & " and [Reportid]= " & Quotes(strReportID), conn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    bOpened = NTFSAuditorCommon.mGlob.OpenRecordsetEx(conn, rs, "Select * from [" & strResName & "tblAccountsList] where [TaskName]=" & Quotes(strTaskName) & " and [Reportid]= " & Quotes(strReportID))
                End If
                If bOpened Then
                    While Not rs.Eof
                        ' ListItemPresent skips names that are already listed, so duplicate rows
                        ' or repeated calls add each name only once.
                        If Not ListItemPresent(objListView, rs("Account Name").Value) Then
                            ' This overload takes a key, a text and an image key, so the account
                            ' name serves as both key and text, with no image.
                            objListView.Items.Add(rs("Account Name").Value, rs("Account Name").Value, "")
                        End If
                        rs.MoveNext()
                    End While
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        ' Each close goes through the helper matching the backend that opened the
                        ' object.
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                    ' Clearing the flag after closing keeps the Catch block from closing the
                    ' recordset a second time.
                    bOpened = False
                End If
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(conn)
                Else
                    CloseDBConnectionEx(conn)
                End If
                ' Cleared for the same reason as bOpened, so the connection is closed only once.
                bConnected = False
            End If
        Catch ex As Exception
            ' The VB Err object carries the caught exception's number and description into the
            ' log. The exception is not rethrown, so rows added before the failure stay in the
            ' list.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "LoadAccountsListForScanProfilePowerExport")
            ' Only objects the flags still mark as open are released here.
            If bOpened Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If
            End If
            If bConnected Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(conn)
                Else
                    CloseDBConnectionEx(conn)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' EnumerationMode BrowserService enumerates directly, ActiveDirectory first looks up binding
    ''' options and credentials for the domain, and any other value only adds the nodes.
    ''' </summary>
    Public Sub FillTreeWithComputersEXForUSERS(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        ' The wait cursor, the Refresh and the window lock come first, so the user sees the busy
        ' state before enumeration starts.
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32())
        Processing = True
        Dim domainName As String
        Dim bLocalBinding As Boolean
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
            EnumerateComputersForUSERS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            domainName = String.Empty
            ' The domain name comes from the node text only when a root is used and a domain node
            ' was supplied; otherwise the caller's AStr_DomainName is used.
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                domainName = ANodeDomain.Text
            Else
                domainName = AStr_DomainName
            End If
            If NTFSAuditorCommon.ADConnectionManager.GetBindingOptions(domainName, False, Nothing) Then
                ' Credentials are cleared before GetBindingCredentials fills them, so values left
                ' from an earlier domain don't carry over.
                NTFSAuditorCommon.ADConnectionManager.ServerEnumUserName = String.Empty
                NTFSAuditorCommon.ADConnectionManager.ServerEnumPassword = String.Empty
                bLocalBinding = False
                NTFSAuditorCommon.ADConnectionManager.GetBindingCredentials(domainName, NTFSAuditorCommon.ADConnectionManager.ServerEnumUserName, NTFSAuditorCommon.ADConnectionManager.ServerEnumPassword, bLocalBinding)
                NTFSAuditorCommon.ADConnectionManager.IsLocalBinding = bLocalBinding
                ' The "enumerateex" mode and the freshly set credentials and binding flag are
                ' handed over before the nodes are added.
                NTFSAuditorCommon.ADConnectionManager.ShowStatusEnumeration("enumerateex", NTFSAuditorCommon.ADConnectionManager.ServerEnumUserName, NTFSAuditorCommon.ADConnectionManager.ServerEnumPassword, NTFSAuditorCommon.ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodesForUSERS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                ' When no binding options are found, Zap is called on tblADServers in ARKMain.lst,
                ' limited to rows whose [Domain Name] matches this domain, before the nodes are
                ' rebuilt.
                Zap("tblADServers", NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True), "[Domain Name]=" & Quotes(domainName))
                AddNodesForUSERS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' A domain node whose image key AddNodesForUSERS left as "domainerror" gets its
                ' first child relabeled and shown with the "computererror" image.
                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        Else
            AddNodesForUSERS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If
        ' The form is enabled again on every enumeration path before painting is unlocked.
        ATTreeView.FindForm().Enabled = True
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub
End Module
End Namespace
