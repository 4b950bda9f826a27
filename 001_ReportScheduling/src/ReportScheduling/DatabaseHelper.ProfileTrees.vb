Namespace ReportScheduling
''' <summary>
''' Host trees limited to a scan profile, and the computer fills of the enterprise and
''' user-list trees.
''' </summary>
Partial Module DatabaseHelper
    Private Function ProfileErrorLog() As String
        Return NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
    End Function

    ''' <summary>
    ''' The domain tree limited to a scan profile: the profile becomes the applied domain profile
    ''' (DomainProfileName), the tree is rebuilt with its root, and the profile's domains are
    ''' added under it (each with the "Searching computers..." entry that loads the profile's
    ''' computers when expanded, unless ABOnlyDomains).
    ''' </summary>
    Public Sub LoadDomainsForProfile(ByVal strProfileName As String, ByRef ATTreeView As TreeView, ByVal ABOnlyDomains As Boolean, Optional ByVal ABWithRoot As Boolean = True, Optional ByVal AStr_SelPict As String = "computers")
        Try
            DomainProfileName = strProfileName
            FillTreeWithDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, True)
            Dim varDomains As Object = Nothing
            Dim varEntries As Object = Nothing
            If Not DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(strProfileName, varDomains, varEntries, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), ProfileErrorLog()) OrElse IsNothing(varDomains) Then Exit Sub
            Dim objNodes As TreeNodeCollection = If(ABWithRoot AndAlso ATTreeView.Nodes.Count > 0, ATTreeView.Nodes(0).Nodes, ATTreeView.Nodes)
            For i As Integer = 0 To UBound(varDomains)
                Dim strDomain As String = CStr(varDomains(i) & "")
                If strDomain = "" OrElse objNodes.ContainsKey(strDomain) Then Continue For
                Dim domainNode As TreeNode = objNodes.Add(strDomain, strDomain, AStr_SelPict, AStr_SelPict)
                If Not ABOnlyDomains Then
                    domainNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                End If
            Next
            If ABWithRoot AndAlso ATTreeView.Nodes.Count > 0 Then ATTreeView.Nodes(0).Expand()
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "LoadDomainsForProfile")
        End Try
    End Sub

    ''' <summary>
    ''' The computers a scan profile holds for one domain, under that domain's node (replacing its
    ''' "Searching computers..." entry).
    ''' </summary>
    Public Sub LoadComputersForProfile(ByVal strProfileName As String, ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByVal ABWithSelectedPicture As Boolean = True, Optional ByVal AStr_SelPict As String = "greencomputer")
        Try
            If ANodeDomain Is Nothing Then Exit Sub
            If ANodeDomain.Nodes.ContainsKey("Searching computers...") Then ANodeDomain.Nodes.RemoveByKey("Searching computers...")
            Dim varComputers As Object = Nothing
            Dim varEntries As Object = Nothing
            If Not DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(strProfileName, ANodeDomain.Text, varComputers, varEntries, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), ProfileErrorLog()) OrElse IsNothing(varComputers) Then Exit Sub
            For i As Integer = 0 To UBound(varComputers)
                Dim strHost As String = CStr(varComputers(i) & "")
                If strHost <> "" AndAlso Not ANodeDomain.Nodes.ContainsKey(strHost) Then
                    Dim n As TreeNode = ANodeDomain.Nodes.Add(strHost, strHost, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then n.SelectedImageKey = AStr_SelPict
                End If
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "LoadComputersForProfile")
        End Try
    End Sub

    ''' <summary>
    ''' After the Scan Profiles Manager (Apply) or Clear Profile of a host tree: with a report name
    ''' (Nothing = clear) and a profile, the tree shows that profile's domains; on clear the
    ''' profile is dropped and the tree shows the whole network again. strAppliedProfile returns
    ''' the profile now applied ("" after clear).
    ''' </summary>
    Public Sub ApplyScanProfileToTree(ByVal frm As Form, ByRef ATTreeView As TreeView, ByRef strScanProfileName As String, ByVal strReportName As String, ByVal blnStatus As Boolean, ByRef strAppliedProfile As String)
        Try
            If strReportName Is Nothing Then
                If Not blnStatus Then Exit Sub
                strScanProfileName = Nothing
                strAppliedProfile = String.Empty
                ClearDomainProfile(False)
                FillTreeWithDomains(ATTreeView, False, True, "computers", True)
            ElseIf Not ISEmpty(strScanProfileName) Then
                strAppliedProfile = strScanProfileName
                LoadDomainsForProfile(strScanProfileName, ATTreeView, False, True, "computers")
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "ApplyScanProfileToTree")
        End Try
    End Sub

    ''' <summary>
    ''' Computers of a domain in the enterprise host tree, enumerated as FillTreeWithComputersEX
    ''' does: they replace its "torch" placeholder (AddNodes in Active Directory mode takes the
    ''' domain's first node for it).
    ''' </summary>
    Public Sub FillTreeWithComputersForEnterPrise(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        FillTreeWithComputersEX(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
    End Sub

    ''' <summary>
    ''' Computers of a domain for the user-list server picker, without its domain controllers
    ''' (the stored computer lists mark only DCs: [Server Type] = 'DC').
    ''' </summary>
    Public Sub FillTreeWithComputers_OnlyWORKSTATIONS(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        FillTreeWithComputersForEnterPrise(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        Try
            Dim strDomain As String = If(ANodeDomain IsNot Nothing, ANodeDomain.Text, AStr_DomainName)
            Dim objNodes As TreeNodeCollection = If(ANodeDomain IsNot Nothing, ANodeDomain.Nodes, ATTreeView.Nodes)
            Dim strDb As String, strServers As String, strADServers As String
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                strDb = NTFSAuditorCommon.mGlob.CurrentPath("ARKMain.lst", True) : strServers = "[tblServers]" : strADServers = "[tblADServers]"
            Else
                strDb = "NTFSSecurityAuditor-" & My.Computer.Name : strServers = "[MainDBtblServers]" : strADServers = "[MainDBtblADServers]"
            End If
            Dim strTable As String = If(ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory, strADServers, strServers)
            For Each strDC As String In ReadReportColumn(strDb, "Select [Host Name] from " & strTable & " where [Domain Name] = ? and [Server Type] = 'DC'", "Host Name", strDomain)
                For i As Integer = objNodes.Count - 1 To 0 Step -1
                    If String.Equals(objNodes(i).Text, strDC, StringComparison.OrdinalIgnoreCase) Then objNodes.RemoveAt(i)
                Next
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "FillTreeWithComputers_OnlyWORKSTATIONS")
        End Try
    End Sub

    ''' <summary>
    ''' Browser-service half of FillTreeWithComputersEXForUSERS: the domain's computers by the
    ''' computer browser (FillTreeWithComputers).
    ''' </summary>
    Public Sub EnumerateComputersForUSERS(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        FillTreeWithComputers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
    End Sub
End Module
End Namespace
