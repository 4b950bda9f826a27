' Builds tree views on this form: a scan-profile tree that nests each saved profile's domains and
' computers under one bold root node, and a domain node's computer list for share browsing, chosen
' by the current enumeration mode. Both fill methods show a wait cursor, freeze painting with
' LockWindowUpdate and set mGlob.Processing before their work, then undo all three at the end, so
' a new exit path must restore them too. Profile, domain and computer names come from
' DomainScanFunctions lookups that read the configuration and get the error log path.
' SetParentNodeChkImage climbs from a node and uses GetChildchkImgCount to compare each ancestor's
' child count with how many children show "checked1".
Imports NTFSAuditorCommon
Imports DomainTreeForms

Namespace NTFSAuditorDomainScanner
    Partial Public Class frmAccLoadDlg
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Fills ATTreeView with profile, domain and computer nodes keyed by their names, so
        ''' repeated calls skip nodes that already exist unless AB_Forced clears the tree first.
        ''' Nodes are added only when ABWithRoot is False; with ABWithRoot True the lookups and
        ''' loops still run but add nothing beneath the root.
        ''' </summary>
        Public Sub FillTreeWithScanProfileComputersWithDomains(ByRef ATTreeView As TreeView, _
                                                    ByRef ABOnlyDomains As Boolean, _
                                                    Optional ByRef ABWithRoot As Boolean = True, _
                                                    Optional ByRef AStr_SelPict As String = "computers", _
                                                    Optional ByRef AB_Forced As Boolean = False, _
                                                    Optional ByRef ShowLine As Boolean = True)

            Dim vnI As Short

            Dim TNNodeComputerName As TreeNode = New TreeNode

            ' Starts as a detached node and is reassigned only when a profile node is created,
            ' which happens only in the ABWithRoot False branch.
            Dim TNNodeVolumeParentAll As TreeNode = New TreeNode

            Dim strT As String

            Dim varProfileList As Object = Nothing

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ATTreeView.Refresh()
            ' Painting of the form's window stays frozen until LockWindowUpdate(0) at the end, so
            ' the many node additions appear at once.
            DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
            mGlob.Processing = True

            ' Clearing removes the root as well, so with ShowLine set it is rebuilt just below.
            If AB_Forced Then
                ATTreeView.Nodes.Clear()
            End If

            ATTreeView.ImageList = img16by16

            ' Later steps look up the root only by its "SCANROOTSlash" key, so they rely on this
            ' node already being in the tree.
            If ShowLine Then
                If Not ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                    ATTreeView.Nodes.Add("SCANROOTSlash", "Scan Profiles (Computers)")
                    ATTreeView.Nodes("SCANROOTSlash").ImageKey = "dots"
                    ATTreeView.Nodes("SCANROOTSlash").SelectedImageKey = "dots"
                    ATTreeView.Nodes("SCANROOTSlash").NodeFont = New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                    ATTreeView.Nodes("SCANROOTSlash").Text &= String.Empty
                End If
            End If
            ' The log file name is resolved to a full path through mGlob.CurrentPath and passed to
            ' each DomainScanFunctions lookup.
            strT = "NTFSSecurityAuditorErrorLog.Log"
            ' GetSavedProfiles fills varProfileList by reference; its Boolean result picks between
            ' the profile loop and the failure branch below.
            If DomainScanFunctions.GetSavedProfiles(varProfileList, mGlob.CurrentPath(strT, True), mGlob.RetrieveDataFromConfiguration()) Then

                If varProfileList Is Nothing Then
                    ' The empty-profile marker is keyed "SCANROOTempty", so it is added at most
                    ' once however often the tree is refilled.
                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                        ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                        ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                        ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
                    End If
                End If
                For vnI = 0 To UBound(varProfileList)
                    Dim varDomainList As Object = Nothing
                    Dim varComputerList As Object = Nothing
                    Dim varServerList As Object = Nothing
                    Dim varDomainListAll As Object = Nothing
                    Dim strProfile As String = String.Empty
                    ' Each profile name is used as both the key and the text of its tree node.
                    strProfile = varProfileList(vnI)
                    Dim vnDI As Integer = 0
                    Dim vnCI As Integer = 0
                    strT = "NTFSSecurityAuditorErrorLog.Log"
                    ' Fills varDomainList by reference with the profile's domains; a False result
                    ' or a Nothing list skips the profile without adding anything.
                    If DomainScanFunctions.GetDomainListForScanProfile(strProfile, varDomainList, varDomainListAll, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath(strT, True)) Then
                        If Not IsNothing(varDomainList) Then
                            For vnDI = 0 To UBound(varDomainList)
                                Dim strT3 As String = "NTFSSecurityAuditorErrorLog.Log"
                                ' Computers are fetched per profile and domain, so the same
                                ' computer name can appear under several domains or profiles.
                                If DomainScanFunctions.GetComputerListForScanProfile(strProfile, varDomainList(vnDI), varComputerList, varServerList, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath(strT3, True)) Then
                                    If Not IsNothing(varComputerList) Then
                                        For vnCI = 0 To UBound(varComputerList)

                                            If ABWithRoot = False Then
                                                ' A profile node is created only on its first
                                                ' computer. Example: profile P with domain D1
                                                ' holding A and B, and D2 holding none, gives P > D1
                                                ' > A, B; D2 gets no node because its node is added
                                                ' inside the computer loop.
                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey(varProfileList(vnI)) Then
                                                    ' The profile node uses AStr_SelPict, "computers" by
                                                    ' default, as both its normal and selected image.
                                                    TNNodeVolumeParentAll = ATTreeView.Nodes("SCANROOTSlash").Nodes.Add(varProfileList(vnI), varProfileList(vnI), AStr_SelPict, AStr_SelPict)
                                                End If

                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(varProfileList(vnI)).Nodes.ContainsKey(varDomainList(vnDI)) Then
                                                    ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(varProfileList(vnI)).Nodes.add(varDomainList(vnDI), varDomainList(vnDI))
                                                End If

                                                ' A computer already under this profile and domain
                                                ' is skipped, which keeps duplicate entries in the
                                                ' list from making duplicate nodes.
                                                If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(varProfileList(vnI)).Nodes(varDomainList(vnDI)).Nodes.ContainsKey(varComputerList(vnCI)) Then

                                                    TNNodeComputerName = New TreeNode

                                                    TNNodeComputerName = ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(varProfileList(vnI)).Nodes(varDomainList(vnDI)).Nodes.Add(varComputerList(vnCI), _
                                                                                                                        varComputerList(vnCI))

                                                    ' "scanserver" is one of the two tags
                                                    ' SetParentNodeChkImage tests when it walks
                                                    ' ancestors.
                                                    TNNodeComputerName.Tag = "scanserver"

                                                    ' The child keyed and tagged USER_TAG gives each new
                                                    ' computer an expand marker before any users are
                                                    ' loaded.
                                                    TNNodeComputerName.Nodes.Add(USER_TAG, "Searching for users.....")
                                                    TNNodeComputerName.Nodes(USER_TAG).Tag = USER_TAG
                                                End If

                                            End If


                                        Next

                                    End If
                                End If

                            Next
                        End If
                    End If

                Next
            Else
                ' In the failure branch the empty marker is shown only if GetSavedProfiles left
                ' the list as Nothing.
                If varProfileList Is Nothing Then
                    If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                        ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                        ATTreeView.Nodes("SCANROOTSlash").Nodes.Item("SCANROOTempty").ImageKey = "dots"
                        ATTreeView.Nodes("SCANROOTSlash").Nodes.Item("SCANROOTempty").SelectedImageKey = "dots"
                    End If
                End If
            End If


            ' With ABWithRoot True the profile node variable is selected and expanded; otherwise
            ' the root is expanded so the added profiles are visible.
            If ABWithRoot Then
                If Not (TNNodeVolumeParentAll Is Nothing) Then
                    TNNodeVolumeParentAll.Expand()
                    ATTreeView.SelectedNode = TNNodeVolumeParentAll
                End If
            Else
                If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                    ATTreeView.Nodes("SCANROOTSlash").Expand()
                End If
            End If


            ' Restores the processing flag, painting and cursor that were set at the start of the
            ' method.
            mGlob.Processing = False
            DomainScanFunctions.LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' Walks from ANode's parent up to the top-level node. For each ancestor it compares the
        ''' number of direct children with the number showing the "checked1" image. A node without a
        ''' parent returns at once.
        ''' </summary>
        Public Sub SetParentNodeChkImage(ByRef ANode As TreeNode)

            Dim TNParent As TreeNode

            If ANode.Parent Is Nothing Then Exit Sub

            If ANode.ImageKey = "checked1" And Not ANode.ImageKey = "checked1" Then GoTo 1

            TNParent = ANode.Parent

            Do Until TNParent Is Nothing

                ' GetNodeCount(False) counts only direct children, which matches
                ' GetChildchkImgCount's sibling walk. Example: three children, two of them
                ' "checked1", gives 3 against 2 and takes the Else branch.
                If TNParent.GetNodeCount(False) = GetChildchkImgCount(TNParent) Then
                    If TNParent.Tag = "server" Or TNParent.Tag = "scanserver" Then
                    End If
                Else
                    If TNParent.Tag = "server" Or TNParent.Tag = "scanserver" Then
                    End If

                End If
                ' The loop ends after the top-level node, whose Parent is Nothing.
                TNParent = TNParent.Parent

            Loop

1:
        End Sub

        ''' <summary>
        ''' Counts ANode's direct children whose ImageKey is exactly "checked1", walking from
        ''' FirstNode through NextNode and adding to the implicit return value, which starts at 0.
        ''' FirstNode is read before any test, so ANode must have at least one child.
        ''' </summary>
        Public Function GetChildchkImgCount(ByRef ANode As TreeNode) As Short

            Dim TNChild As TreeNode

            TNChild = ANode.FirstNode
            Do

                If TNChild.ImageKey = "checked1" Then GetChildchkImgCount += 1

                TNChild = TNChild.NextNode
            Loop Until TNChild Is Nothing


        End Function

        ''' <summary>
        ''' This chooses how to list the domain's computers from
        ''' ADConnectionManager.EnumerationMode. The browser service's list (tblServers) goes to
        ''' PopulateDomainComputers, Active Directory uses stored credentials, and any other mode
        ''' uses default enumeration.
        ''' </summary>
        Public Sub FillTreeWithComputersEXForShares(ByRef ATTreeView As TreeView, _
                                                    ByRef ANodeDomain As TreeNode, _
                                                    Optional ByRef ABWithSelectedPicture As Boolean = True, _
                                                    Optional ByRef AStr_SelPict As String = "greencomputer", _
                                                    Optional ByRef AStr_DomainName As String = "", _
                                                    Optional ByRef ABWithRoot As Boolean = True)


            ' Same setup as the profile fill: wait cursor, frozen painting and the processing
            ' flag, all undone at the end.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ATTreeView.Refresh()
            DomainScanFunctions.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32())
            mGlob.Processing = True

            If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then

                ' Browser mode passes every argument to PopulateDomainComputers unchanged and
                ' skips the error relabeling below.
                PopulateDomainComputers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

            ElseIf ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                'To enumerate with user given credential.

                Dim strDomainName As String = String.Empty
                ' These locals receive by-reference results from ADConnectionManager calls; only
                ' the credential values and the local-binding flag are used afterward.
                Dim bAnonymous As Boolean = False 'Will not care
                Dim strTempUserName As String 'Will not care
                Dim strTempPassword As String 'Will not care
                Dim bIsLocalBinding As Boolean = False 'Will not care

                ' The domain name comes from the node's text when ABWithRoot is set and a node is
                ' given; otherwise AStr_DomainName is used.
                If ABWithRoot And Not ANodeDomain Is Nothing Then
                    strDomainName = ANodeDomain.Text
                Else
                    strDomainName = AStr_DomainName
                End If

                ' A True result means a stored binding exists for this domain, so its stored
                ' credentials are used for enumeration.
                If ADConnectionManager.GetBindingOptions(strDomainName, bAnonymous, Nothing) Then 'True = Bind to selected controller

                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty

                    ' The returned user name, password and local-binding flag are copied into
                    ' ADConnectionManager's shared fields, which are then passed to
                    ' ShowStatusEnumeration.
                    ADConnectionManager.GetBindingCredentials(strDomainName, strTempUserName, strTempPassword, bIsLocalBinding)

                        ADConnectionManager.ServerEnumPassword = strTempPassword
                        ADConnectionManager.ServerEnumUserName = strTempUserName
                        ADConnectionManager.IsLocalBinding = bIsLocalBinding

                        ADConnectionManager.ShowStatusEnumeration("enumerateex", _
                                                                    ADConnectionManager.ServerEnumUserName, _
                                                                    ADConnectionManager.ServerEnumPassword, _
                                                                    ADConnectionManager.IsLocalBinding, _
                                                                     ATTreeView, _
                                                                     ANodeDomain, _
                                                                     ABWithSelectedPicture, _
                                                                     AStr_SelPict, _
                                                                     AStr_DomainName, _
                                                                     ABWithRoot)

                        DomainTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                Else
                    'Binding not found or user level not given for the particular domain!
                    'False = Bind to available DC

                    mGlob.Zap("tblADServers", _
                              mGlob.CurrentPath("ARKMain.lst", True), _
                              "[Domain Name]=" & DomainScanFunctions.Quotes(strDomainName))

                    ' Without a stored binding, mGlob.Zap is first called on tblADServers with a
                    ' filter on this domain's name, and then the nodes are built.
                    DomainTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                    ' If the domain node ended up with the "domainerror" image, its first child is
                    ' relabeled as an empty result with the error image; this needs that first
                    ' child to exist.
                    If Not ANodeDomain Is Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If

                End If

            Else


                ' Any other mode builds the nodes directly. ANodeDomain is read without a Nothing
                ' check here, so callers in this mode must pass a node.
                DomainTreeForm.AddNodesForShares(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If

            End If

            ' The form is enabled here whatever its state was before the call, then the processing
            ' flag, painting and cursor are restored.
            ATTreeView.FindForm.Enabled = True
            mGlob.Processing = False

            DomainScanFunctions.LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

    End Class
End Namespace
