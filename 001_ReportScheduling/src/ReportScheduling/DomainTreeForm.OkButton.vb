' Handles the OK button of a host-selection dialog and saves the chosen hosts for one or more
' reports. When hosts come from the network, it first checks that a server is ticked. It then
' makes sure the apply-to tree has a node for the current report. Next it picks a save path by
' report kind (domain, other non-permissions, permissions) and by host input option (network or
' scan profile). Scan-profile paths read the combo selection and look up the profile type before
' saving. Every failed check exits without setting DialogResult, so the dialog stays open;
' CheckDomainTrustNodes reads the form's _hasPendingServerChange and _domainSelectionMade flags
' set elsewhere.
Option Strict Off
Option Explicit On

Imports Pelvera.Office.Application.WindowsManagement
Imports NTFSSecurityAuditorManager
Imports Pelvera.Office.Application
Imports System.Data.OleDb
Imports AccessControl
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.General
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class DomainTreeForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order is: validate the selection, seed the apply-to tree, refresh the selected nodes,
    ''' then run exactly one save branch. Only a run that reaches the end sets DialogResult to OK
    ''' and closes the form. An early Exit Sub, or an exception caught below, leaves the form open
    ''' without an OK result.
    ''' </summary>
    Private Sub OkButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Try

            'server

            If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromNetwork Then

                ' When hosts come from the network, at least one checked server is needed before
                ' anything else runs. Both branches show the same text.
                If HasCheckedServer() = False Then
                    If gobjReportInfo.AllowDomainSelection = True Then
                        MsgBox("Select Shares ", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Else
                        MsgBox("Select Shares", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    End If
                    Exit Sub
                End If

            End If


            'Profiles


            Dim scanProfileType As ReportConstants.HostListType


            ' strscanprofile is filled only when the combo has a selected item whose ItemData is
            ' not -1. An item tagged -1 is never treated as a profile name, and the variable stays
            ' Nothing.
            Dim strscanprofile As String

            If mGlob.GB_FullVersion = False Then

                If gobjReportInfo.IsPermissionsReport = False Then

                    If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromNetwork Then

                    ElseIf _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromScanProfile Then

                        If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 Then
                            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                strscanprofile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                            End If
                        End If

                    End If


                Else

                    If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromNetwork Then

                        If gobjReportInfo.AllowDomainSelection = False Then

                            If Not tvwEnterprise.SelectedNode Is Nothing Then
                            End If

                        End If


                    ElseIf _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromScanProfile Then

                        If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 Then
                            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                strscanprofile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                            End If
                        End If

                    End If


                End If

            End If


            ' Seeds the apply-to tree with the current report when the tree is empty. This gives
            ' the per-node loops and the calls below that take tvwApplyToReports at least one
            ' report to work on.
            If tvwApplyToReports.Nodes.Count = 0 Then
                If InStr(gobjReportInfo.ReportName, "|") <> 0 Then
                    Dim strmain, strsub As String
                    ' ReportName is split at the first "|". For "Main|Sub", the node gets key
                    ' "Sub" and text "Main". Without a "|", the report name is both key and text.
                    strmain = Mid(gobjReportInfo.ReportName, 1, InStr(gobjReportInfo.ReportName, "|") - 1)
                    strsub = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
                    tvwApplyToReports.Nodes.Add(strsub, strmain)
                Else
                    tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName, gobjReportInfo.ReportName)
                End If

            End If

            If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromNetwork Then

                ' The message names "domain/server" only when domain selection is allowed;
                ' otherwise it asks for a server.
                If HasCheckedServer() = False Then
                    If gobjReportInfo.AllowDomainSelection = True Then
                        MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    Else
                        MsgBox("Select a server", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                    End If
                    Exit Sub
                End If

                ' Runs only after a checked server is confirmed, and before any of the
                ' network-input save calls below.
                RefreshSelectedNodes(tvwEnterprise, gobjReportInfo.IsStandardReport)

            End If

            ' Domain reports save schedule entries for network input, or apply the chosen scan
            ' profile. Validation runs first in both cases.
            If gobjReportInfo.IsDomainReport = True Then
                If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromNetwork Then

                    ' In this branch checkTrust is always True, so the result depends only on the
                    ' "Domains-Trust" nodes and the two form flags.
                    If CheckDomainTrustNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport) = False Then
                        Exit Sub
                    End If
                    ' Network input carries no profile, so an empty profile name and spTypeUnknown
                    ' are passed.
                    Call SaveScheduleEntries(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", ReportConstants.HostListType.spTypeUnknown)
                ElseIf _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromScanProfile Then

                    ' The profile targets must pass validation against the apply-to tree before
                    ' the profile is read from the combo.
                    If ValidateScanProfileTargets(tvwApplyToReports, gobjReportInfo.IsDomainReport) = False Then
                        Exit Sub
                    End If

                    ' If no valid profile is selected, nothing is applied, yet execution still
                    ' falls through to DialogResult OK.
                    If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 Then
                        If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                            strscanprofile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                            ' scanProfileType gets its value only through this call and is then
                            ' passed on to the apply routines. If the lookup fails, the user is
                            ' told and the dialog stays open.
                            If DatabaseHelper.GetScanProfileType(strscanprofile, scanProfileType) = False Then
                                MsgBox("Unable to retrive profile type for " & DatabaseHelper.Quotes(strscanprofile) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                Exit Sub
                            End If

                            ' Only BackEndDatabase values MDB and SQL apply the profile. Any
                            ' other value applies nothing, yet the dialog still closes with OK.
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                Call ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, strscanprofile, scanProfileType)
                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                Call ApplyProfileToSchedules(tvwApplyToReports, _hostInputOption, strscanprofile, scanProfileType)

                            End If
                        End If
                    End If

                End If
            Else

                ' Non-domain reports split here: non-permissions reports use the legacy schedule
                ' save or the profile apply, and permissions reports use the host-entry routines
                ' in the Else part.
                If gobjReportInfo.IsPermissionsReport = False Then
                    If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromNetwork Then
                        ' Same arguments as the domain path, but no trust-node check is made
                        ' first.
                        Call SaveScheduleEntriesLegacy(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", ReportConstants.HostListType.spTypeUnknown)
                    ElseIf _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromScanProfile Then
                        If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 Then
                            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                strscanprofile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                If DatabaseHelper.GetScanProfileType(strscanprofile, scanProfileType) = False Then
                                    MsgBox("Unable to retrive profile type for " & DatabaseHelper.Quotes(strscanprofile) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                    Exit Sub
                                End If

                                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                    Call ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, strscanprofile, scanProfileType)
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                    Call ApplyProfileToSchedules(tvwApplyToReports, _hostInputOption, strscanprofile, scanProfileType)

                                End If
                            End If
                        End If


                    End If
                    '******************** For permission reports
                Else

                    ' With OperationMode False, hosts are written across the apply-to tree and the
                    ' option is saved per node. Otherwise they are inserted for a single report
                    ' name, which is TempReportName for search reports.
                    If gobjReportInfo.OperationMode = False Then

                        If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromScanProfile Then
                            If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 Then
                                If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    strscanprofile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    If DatabaseHelper.GetScanProfileType(strscanprofile, scanProfileType) = False Then
                                        MsgBox("Unable to retrive profile type for " & DatabaseHelper.Quotes(strscanprofile) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                        Exit Sub
                                    End If


                                    Dim objShares As New List(Of String)
                                    Dim j, k As Integer
                                    Dim arrDomainNames As Object = Nothing
                                    Dim arrDomainSIDs As Object = Nothing
                                    Dim arrShares As Object = Nothing
                                    Dim arrMUShares As Object = Nothing

                                    ' Expands the profile into domain\share strings prefixed with
                                    ' "D". For domain "Sales" with shares "Docs" and "Docs", the
                                    ' list ends with the single entry "DSales\Docs". A failed
                                    ' lookup or a Nothing array for a domain contributes no
                                    ' entries.
                                    If GetDomainListForScanProfile(strscanprofile, arrDomainNames, arrDomainSIDs) = True Then
                                        If Not IsNothing(arrDomainNames) Then
                                            For j = 0 To UBound(arrDomainNames, 1)
                                                If GetComputerListForScanProfile(strscanprofile, arrDomainNames(j), arrShares, arrMUShares) = True Then
                                                    If Not IsNothing(arrShares) Then
                                                        For k = 0 To UBound(arrShares, 1)

                                                            ' List.Contains is a linear search, so duplicates
                                                            ' across domains and shares are skipped at a cost
                                                            ' that grows with the square of the share count.
                                                            If objShares.Contains("D" & arrDomainNames(j) & "\" & arrShares(k)) = False Then
                                                                objShares.Add("D" & arrDomainNames(j) & "\" & arrShares(k))
                                                            End If

                                                        Next
                                                    End If

                                                End If

                                            Next
                                        End If

                                    End If


                                    If objShares.Count > 0 Then
                                        ' Called only when the profile produced at least one
                                        ' share, so an empty profile leaves existing host entries
                                        ' untouched.
                                        Call ReplaceHostEntries(tvwApplyToReports, gobjReportInfo.EnumObjectType, objShares)
                                    End If


                                    If gobjReportInfo.IsPermissionsReport = True Then
                                        Dim rptname As String = String.Empty
                                        Dim itr As Integer
                                        Dim strrptname As String = Nothing
                                        ' Saves the option under the Name of every node, as the hosts
                                        ' above are saved.
                                        For itr = 0 To tvwApplyToReports.Nodes.Count - 1
                                            rptname = tvwApplyToReports.Nodes(itr).Name
                                            ' strrptname stays Nothing on every call, so the node
                                            ' Name is the only value that differs between saves.
                                            Call DatabaseHelper.SaveReportHostInputOption(rptname, strrptname, True, _hostInputOption, strscanprofile, scanProfileType)
                                        Next
                                    End If
                                End If
                            End If
                        Else
                            ' Network input in this mode saves the host selection from tvwSelected
                            ' against the apply-to tree, with no profile involved.
                            Call SaveReportHostSelection(tvwApplyToReports, tvwSelected, gobjReportInfo.EnumObjectType)
                        End If
                    Else

                        If _hostInputOption <> ReportConstants.HostInputOption2.HostInputOptionFromScanProfile Then
                            If gobjReportInfo.IsSearchReport = True Then
                                ' Search reports are stored under TempReportName and others under
                                ' ReportName. The scan-profile branch below makes the same choice
                                ' for InsertHostEntries.
                                Call SaveReportHostEntries(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.TempReportName)
                            Else
                                Call SaveReportHostEntries(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.ReportName)
                            End If

                        Else
                            If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 Then
                                If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    strscanprofile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    If DatabaseHelper.GetScanProfileType(strscanprofile, scanProfileType) = False Then
                                        MsgBox("Unable to retrive profile type for " & DatabaseHelper.Quotes(strscanprofile) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                        Exit Sub
                                    End If


                                    Dim objShares As New List(Of String)
                                    Dim j, k As Integer
                                    Dim arrDomainNames As Object = Nothing
                                    Dim arrDomainSIDs As Object = Nothing
                                    Dim arrShares As Object = Nothing
                                    Dim arrMUShares As Object = Nothing

                                    ' Same domain and share expansion as in the OperationMode
                                    ' False branch, giving deduplicated "D"-prefixed domain\share
                                    ' strings.
                                    If GetDomainListForScanProfile(strscanprofile, arrDomainNames, arrDomainSIDs) = True Then
                                        If Not IsNothing(arrDomainNames) Then
                                            For j = 0 To UBound(arrDomainNames, 1)
                                                If GetComputerListForScanProfile(strscanprofile, arrDomainNames(j), arrShares, arrMUShares) = True Then
                                                    If Not IsNothing(arrShares) Then
                                                        For k = 0 To UBound(arrShares, 1)

                                                            If objShares.Contains("D" & arrDomainNames(j) & "\" & arrShares(k)) = False Then
                                                                objShares.Add("D" & arrDomainNames(j) & "\" & arrShares(k))
                                                            End If

                                                        Next
                                                    End If

                                                End If

                                            Next
                                        End If

                                    End If



                                    ' As above, an empty share list writes no host entries, but
                                    ' the profile option is still saved below.
                                    If objShares.Count > 0 Then
                                        If gobjReportInfo.IsSearchReport = True Then
                                            Call InsertHostEntries(gobjReportInfo.EnumObjectType, objShares, gobjReportInfo.TempReportName)
                                        Else
                                            Call InsertHostEntries(gobjReportInfo.EnumObjectType, objShares, gobjReportInfo.ReportName)
                                        End If
                                    End If


                                    If gobjReportInfo.IsPermissionsReport = True Then
                                        Dim rptname As String = String.Empty
                                        Dim itr As Integer
                                        For itr = 0 To tvwApplyToReports.Nodes.Count - 1
                                            rptname = tvwApplyToReports.Nodes(itr).Name
                                        Next
                                        Dim savename As String = gobjReportInfo.ReportName
                                        ' The option is saved under the current report name, with
                                        ' Currentstep, the search flag and TempReportName passed
                                        ' alongside. ReportName is then set from savename after
                                        ' the call.
                                        Call DatabaseHelper.SavePermissionReportHostInputOption(savename, _hostInputOption, strscanprofile, scanProfileType, gobjReportInfo.Currentstep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
                                        gobjReportInfo.ReportName = savename
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Reached only when no branch exited early, including the cases where nothing was
            ' saved.
            DialogResult = System.Windows.Forms.DialogResult.OK

            Me.Close()

        Catch ex As Exception
            ' In a VB.NET Catch, Err reflects the caught exception, so its number and description
            ' are logged. The form is left open with no OK result.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "CmdOKClick")
        End Try



    End Sub

    ''' <summary>
    ''' Returns True unless checkTrust is True and a top-level node's text is "Domains-Trust" while
    ''' a server change is pending and no domain selection was made. In that case it warns and
    ''' returns False.
    ''' </summary>
    Private Function CheckDomainTrustNodes(ByRef treeView As Object, ByRef checkTrust As Boolean) As Boolean
        '====================================================================================='
        ' Name               : CheckDomainTrustNodes
        ' Descrption         : Validates the control values
        ' Parameters         : treeView-Object passed byref, checkTrust-Boolean passed byref
        '====================================================================================='
        Dim Validate As Boolean = True   'Boolean variable used toset the return value
        Dim i As Short
        ' Leaving here skips the assignment at the end, so the function returns Boolean's default,
        ' False, rather than Validate.
        If (checkTrust = False) Then
            Exit Function
        End If

        ' Only the tree's top-level nodes are visited; child nodes are never checked. Late binding
        ' on Object requires treeView to expose Nodes, Count and Text at run time.
        For i = 0 To treeView.Nodes.Count - 1  'Loops thru all nodes in the tree view

            If treeView.Nodes(i).Text = "Domains-Trust" Then             'checks for the strings Domains-Trust

                ' Uses And, not AndAlso, so both flags are read. The result is the same because
                ' each side is a plain Boolean.
                If _hasPendingServerChange And (_domainSelectionMade = False) Then

                    ' The message is shown once for each matching node, so two "Domains-Trust"
                    ' nodes give two prompts and the result is still False.
                    MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information, "NTFS Security Auditor")    'Shows a message

                    Validate = False                                   'sets the return value to false

                End If

            End If

        Next i

        CheckDomainTrustNodes = Validate   'Function returns the return value

    End Function

End Class
End Namespace
