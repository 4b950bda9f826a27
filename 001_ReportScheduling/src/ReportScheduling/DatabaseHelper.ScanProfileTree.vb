' Fills a Windows Forms TreeView with the computers listed in saved scan profiles. It reads the
' saved profile names, then each profile's sub-domains, then each sub-domain's computers, all
' through DomainTreeForms.DomainScanFunctions with the current data path and error log path.
' Computers go under one top-level node keyed SCANPROFILE_ROOT, with one child per profile, and
' each computer gets a placeholder child. Redraw is suspended and the shared Processing flag is
' raised while this runs, and both are restored at the end.
Option Strict Off
Option Explicit On

Imports System
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Collections
Imports SysCollect = System.Collections.Generic
Imports System.Drawing

Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' This key is used both to find the top-level node with ContainsKey and to create it, so every
    ''' call reuses the same node.
    ''' </summary>
    Public Const SCANPROFILE_ROOT As String = "SCANROOT"

    ''' <summary>
    ''' Computer nodes are added only when ABWithRoot is False. When it is True, the profile lists
    ''' are still read, but the tree only gets the network root from AddRootTreeNode.
    ''' </summary>
    Public Sub FillTreeWithScanProfileComputers(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)

        Dim LTObjNewServRoot As New TreeNode
        Dim LTDomainNode As New TreeNode
        Dim LiCounterI As Int16

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        ' This locks redraw for the whole form while nodes are added. It must stay paired with
        ' LockWindowUpdate(0) at the end, or the form stops repainting.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)

        Dim lArr_Domains As Object = Nothing


        Processing = True
        ' Without AB_Forced, existing nodes are kept, and the key checks below make a repeat call
        ' add only profiles or computers not already present.
        If AB_Forced = True Then
            ATTreeView.Nodes.Clear()
        End If

        If ABWithRoot = True Then
            If AddRootTreeNode(ATTreeView, StartupHelpers.GObj_DataHandler.GStr_Resource, LTObjNewServRoot, "net") = True Then
                'To check if calling form is Choose Computers then we change root caption 
                If ATTreeView.FindForm.Name = "frmChooseComputers" Then
                    ' Only the form whose Name is frmChooseComputers gets the renamed root.
                    LTObjNewServRoot.Text = "Enterprise"
                End If
                LTObjNewServRoot.ForeColor = System.Drawing.SystemColors.Highlight
                LTObjNewServRoot.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                LTObjNewServRoot.Text &= String.Empty
            End If
        End If


        DomainProfileName = String.Empty


        If DomainTreeForms.DomainScanFunctions.GetSavedProfiles(lArr_Domains, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True)) = True Then

            Dim l_strDomainProfileName As String = String.Empty

            ' Each profile name serves as both the key and the text of its domain node.
            For LiCounterI = 0 To UBound(lArr_Domains)

                Dim lArr_SubDomains As Object = Nothing
                Dim lArr_Computers As Object = Nothing
                Dim lArr_Shares As Object = Nothing
                Dim lBoo_Shares As Object = Nothing

                l_strDomainProfileName = String.Empty

                l_strDomainProfileName = CStr(lArr_Domains(LiCounterI))


                If DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(l_strDomainProfileName, lArr_SubDomains, lArr_Shares, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) = True AndAlso Not IsNothing(lArr_SubDomains) Then

                    Dim intJ As Int32
                    ' The IsNothing guards skip a lookup that returns True but yields no array,
                    ' before UBound is taken on it.
                    For intJ = 0 To UBound(lArr_SubDomains)

                        If DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(l_strDomainProfileName, CStr(lArr_SubDomains(intJ)), lArr_Computers, lBoo_Shares, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) = True AndAlso Not IsNothing(lArr_Computers) Then
                            Dim intIndex As Int32

                            For intIndex = 0 To UBound(lArr_Computers)

                                If ABWithRoot = False Then

                                    If ATTreeView.Nodes.ContainsKey(SCANPROFILE_ROOT) = False Then
                                        ATTreeView.Nodes.Add(SCANPROFILE_ROOT, "Scan Profile (Computers)")
                                    End If

                                    ' A profile's node is created only when its first computer is
                                    ' reached, so a profile with no computers gets no node.
                                    ' Computers from all sub-domains of one profile are merged
                                    ' under this single node.
                                    If ATTreeView.Nodes.Item(SCANPROFILE_ROOT).Nodes.ContainsKey(lArr_Domains(LiCounterI)) = False Then
                                        'Add Domain Node
                                        LTDomainNode = ATTreeView.Nodes.Item(SCANPROFILE_ROOT).Nodes.Add(lArr_Domains(LiCounterI), lArr_Domains(LiCounterI), AStr_SelPict, AStr_SelPict)
                                    End If

                                    'If selected root is other than My Network Places then directly add computer node in treeview
                                    If Not ATTreeView.Nodes.Item(SCANPROFILE_ROOT).Nodes.Item(lArr_Domains(LiCounterI)).Nodes.ContainsKey(lArr_Computers(intIndex)) Then

                                        Dim LTNewComputerNode As TreeNode
                                        LTNewComputerNode = New TreeNode

                                        'Add Child Node
                                        LTNewComputerNode = ATTreeView.Nodes.Item(SCANPROFILE_ROOT).Nodes.Item(lArr_Domains(LiCounterI)).Nodes.Add(lArr_Computers(intIndex), lArr_Computers(intIndex))
                                        ' The placeholder child keyed SHARE_TAG gives the computer
                                        ' node an expand sign before any shares are loaded.
                                        LTNewComputerNode.Tag = "scanserver"

                                        LTNewComputerNode.Nodes.Add(SHARE_TAG, "Searching for shares.....")

                                    End If

                                End If

                            Next
                        End If

                    Next
                End If

            Next
        End If

        ' The root is expanded and selected only in root mode, after all loading is done.
        If ABWithRoot = True Then
            If LTObjNewServRoot IsNot Nothing Then
                LTObjNewServRoot.Expand()
                ATTreeView.SelectedNode = LTObjNewServRoot
            End If
        End If


        ' Processing is lowered before redraw is unlocked and the cursor restored.
        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

End Module
End Namespace
