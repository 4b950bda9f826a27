' Fills a WinForms TreeView with scan-profile data for the domain tree form, in two ways. The
' first method reads the saved profiles, then each profile's domains, then each domain's
' computers. It builds a Profile > Domain > Computer hierarchy under a bold "SCANROOTSlash" root,
' keyed by name so repeated fills merge instead of duplicating. The second method picks a domain
' source by the connection manager's enumeration mode and hands the fill to it. Both stop the
' owning form from redrawing with LockWindowUpdate, show the wait cursor and raise
' mGlob.Processing while they work, then restore all three.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityAuditorCommon.AdsObjectNamespace

Imports NTFSSecurityAuditorCommon.MSNamespace.NTFSUtility.NTFSPermissionsItemCollection
Imports NTFSSecurityAuditorCommon.MSNamespace.NTFSSecurityUtilities
Namespace DomainTreeForms
Partial Public Class DomainTreeForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' AStr_SelPict becomes both the image key and the selected-image key of each profile node
    ''' added below.
    ''' </summary>
    Public Sub FillTreeWithScanProfileComputersWithDomains(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False, Optional ByRef ShowLine As Boolean = False)


        Dim i As Short
        Dim TempComputerNode As System.Windows.Forms.TreeNode
        Dim TempComputerNodeChild As System.Windows.Forms.TreeNode
        Dim TempRootNode As New System.Windows.Forms.TreeNode 'Root-Node
        TempComputerNode = New System.Windows.Forms.TreeNode
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ATTreeView.Refresh()
        ' LockWindowUpdate stops the whole form from repainting while nodes are added. The Finally
        ' block releases it by passing False (0), so an exception during the fill still unlocks
        ' the window and clears Processing.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Try

        Dim aProfileArray As Object = Nothing
        NTFSAuditorCommon.mGlob.Processing = True
        ' AB_Forced rebuilds from scratch. Without it, nodes from an earlier fill remain, and the
        ' ContainsKey checks below merge new data into them.
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If
        ATTreeView.ImageList = Me.img16by16
        If ShowLine Then

            ' The root is created only once. Every later lookup in this method goes through the
            ' "SCANROOTSlash" key, so without ShowLine or an earlier fill, neither profile nodes
            ' nor the placeholder can be added.
            If Not ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                ATTreeView.Nodes.Add("SCANROOTSlash", "Scan Profiles (Computers)")
                ATTreeView.Nodes("SCANROOTSlash").ImageKey = "dots"
                ATTreeView.Nodes("SCANROOTSlash").SelectedImageKey = "dots"
                ATTreeView.Nodes("SCANROOTSlash").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                ATTreeView.Nodes("SCANROOTSlash").Text &= ""
            End If
        End If

        ' GetSavedProfiles fills aProfileArray by reference and reports success. A Nothing array
        ' after either result means no profiles, and both branches then add the same placeholder
        ' under the root.
        If GetSavedProfiles(aProfileArray, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True)) = True Then
            If aProfileArray Is Nothing Then

                ' Only added when the "SCANROOTSlash" root exists, either from ShowLine or
                ' from an earlier fill.
                If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") AndAlso Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                    ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                    ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                    ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
                End If
            Else
            Dim p As Integer
            ' aProfileArray is late-bound under Option Strict Off, so indexing and UBound resolve
            ' at run time. The loop covers index 0 through the last index inclusive.
            For i = 0 To UBound(aProfileArray)
                Dim j As Integer

                Dim sComputerFromProfile As Object = Nothing
                Dim DomainsFromProfile As Object = Nothing
                Dim sDomainNetbiosNameFromProfile As Object = Nothing
                Dim sDomainFromProfile As Object = Nothing
                Dim sScanProfile As String = String.Empty

                sScanProfile = aProfileArray(i)
                ' Each profile is expanded in two stages: first its domain names, then the
                ' computers for each domain. A False result or a Nothing list at either stage
                ' silently skips that profile or domain.
                If (GetDomainListForScanProfile(sScanProfile, DomainsFromProfile, sDomainNetbiosNameFromProfile)) Then
                    If Not (IsNothing(DomainsFromProfile)) Then
                        For p = 0 To UBound(DomainsFromProfile)
                            If GetComputerListForScanProfile(sScanProfile, DomainsFromProfile(p), sComputerFromProfile, sDomainFromProfile) = True Then
                                If Not (IsNothing(sComputerFromProfile)) Then
                                    For j = 0 To UBound(sComputerFromProfile)

                                        ' Nodes are placed only when ABWithRoot is False and the
                                        ' root exists. With ABWithRoot True, the loops still query
                                        ' every profile and domain but add nothing to the tree.
                                        If ABWithRoot = False AndAlso ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                                            ' The profile node's key and text are both the profile
                                            ' name. For example, profile "Daily" with domains A
                                            ' and B yields root > Daily > A and root > Daily > B,
                                            ' each created when that domain's first computer is
                                            ' seen.
                                            If ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey(aProfileArray(i)) = False Then
                                                TempComputerNode = ATTreeView.Nodes("SCANROOTSlash").Nodes.Add(aProfileArray(i), aProfileArray(i), AStr_SelPict, AStr_SelPict)
                                            End If

                                            ' Domain nodes are keyed by domain name within their
                                            ' profile, so the same domain can appear under several
                                            ' profiles without clashing.
                                            If Not ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(aProfileArray(i)).Nodes.ContainsKey(DomainsFromProfile(p)) Then
                                                ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(aProfileArray(i)).Nodes.add(DomainsFromProfile(p), DomainsFromProfile(p))

                                            End If
                                            With ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(aProfileArray(i)).Nodes(DomainsFromProfile(p))


                                                ' Skipping existing computer keys keeps one node per
                                                ' computer per domain, even when a name repeats in
                                                ' the list or across repeated fills.
                                                If Not .Nodes.ContainsKey(sComputerFromProfile(j)) Then
                                                    TempComputerNodeChild = New System.Windows.Forms.TreeNode
                                                    With ATTreeView.Nodes("SCANROOTSlash").Nodes.Item(aProfileArray(i)).Nodes(DomainsFromProfile(p))
                                                        With .Nodes
                                                            TempComputerNodeChild = .Add(sComputerFromProfile(j), sComputerFromProfile(j))
                                                        End With
                                                    End With
                                                    ' The "scanserver" tag marks the node's kind for
                                                    ' code that reads tags, since key and text only hold
                                                    ' the computer name.
                                                    TempComputerNodeChild.Tag = "scanserver"
                                                    ' Adding a child makes the tree draw the computer
                                                    ' node as expandable. The child's key and tag are
                                                    ' both "#USER_NAME#", so it can be found by either.
                                                    TempComputerNodeChild.Nodes.Add("#USER_NAME#", "Searching for users.....")
                                                    TempComputerNodeChild.Nodes("#USER_NAME#").Tag = "#USER_NAME#"

                                                End If
                                            End With
                                        End If
                                    Next j

                                End If
                            End If
                        Next p
                    End If
                End If
            Next i
            End If
        Else
            ' When GetSavedProfiles returns False, a Nothing array still gets the placeholder, but
            ' a non-Nothing array is not walked.
            If aProfileArray Is Nothing Then

                If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") AndAlso Not ATTreeView.Nodes("SCANROOTSlash").Nodes.ContainsKey("SCANROOTempty") Then
                    ATTreeView.Nodes("SCANROOTSlash").Nodes.Add("SCANROOTempty", "<No Profile found. Configure using Scan Profiles Manager.>")
                    ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").ImageKey = "dots"
                    ATTreeView.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").SelectedImageKey = "dots"
                End If
            End If
        End If

        If ABWithRoot Then
            If Not TempRootNode Is Nothing Then

                TempRootNode.Expand()
                ATTreeView.SelectedNode = TempRootNode
            End If
        Else
            ' With ABWithRoot False, the root is expanded so the profile nodes just added are
            ' visible at once.
            If ATTreeView.Nodes.ContainsKey("SCANROOTSlash") Then
                ATTreeView.Nodes("SCANROOTSlash").Expand()
            End If
        End If
        Finally
        ' Resets run in the Finally block so the busy flag, redraw lock and cursor recover even if
        ' a profile lookup throws.
        NTFSAuditorCommon.mGlob.Processing = False
        LockWindowUpdate(False)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Sets up the same cursor, redraw lock and Processing flag as the scan-profile fill, then
    ''' passes every argument unchanged to a domain source chosen by enumeration mode.
    ''' </summary>
    Public Sub FillTreeWithDomainsEXWithSeperator(ByRef ATTreeView As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim LTreeNode As System.Windows.Forms.TreeNode
        LTreeNode = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        NTFSAuditorCommon.mGlob.Processing = True
        ' Clearing happens here before delegating, and AB_Forced is also passed on, so the chosen
        ' source receives the same forced flag.
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If
        ATTreeView.ImageList = Me.img16by16
        ' BrowserService mode fills from PopulateDomainTree and ActiveDirectory mode from the
        ' connection manager. Any other mode leaves the tree as cleared or as it was.
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then

            ' The ByRef arguments go straight through, so any change the callee makes to them
            ' reaches this method's caller.
            PopulateDomainTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then


            NTFSAuditorCommon.ADConnectionManager.GetADDomainsEXWithSeperator(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)

        End If
        If ABWithRoot Then
            If LTreeNode IsNot Nothing Then

                LTreeNode.Expand()
                ATTreeView.SelectedNode = LTreeNode
            End If
        End If

        ' Restores the busy flag, redraw and cursor in the same order as the scan-profile fill's
        ' Finally block.
        NTFSAuditorCommon.mGlob.Processing = False
        LockWindowUpdate(False)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

End Class
End Namespace
