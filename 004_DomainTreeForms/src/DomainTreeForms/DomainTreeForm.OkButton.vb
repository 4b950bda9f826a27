' Handles the OK button of the domain tree dialog. It checks the host selection and makes sure the
' apply-to-reports tree holds at least the current report. It then saves hosts or a scan profile
' for those reports through the form's other members and closes the dialog with OK. Which save
' path runs depends on the host input option (network tree or scan profile), on the flags of the
' shared gobjReportInfo object and, for profiles, on the back-end database. A failed check shows a
' message box and returns early, leaving the dialog open, and ValidateDomainSelection reads the
' form's _hostChecked and _domainChecked flags.
#Region "Imports"
Imports System
Imports Microsoft.VisualBasic.Compatibility
Imports System.Collections.Generic
Imports NTFSAuditorCommon.mVariables
#End Region

Namespace DomainTreeForms
Partial Public Class DomainTreeForm
    Inherits System.Windows.Forms.Form


#Region "ReportHostOption"
#End Region

    ''' <summary>
    ''' Each Exit Sub below leaves DialogResult unset and the form open, so the user can correct the
    ''' input; only a run that reaches the end returns OK.
    ''' </summary>
    Private Sub OnOkClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' Holds the text of the selected combo item, read again in each branch that needs a
        ' profile.
        Dim lstrScanProfileName As String
        ' Passed to GetScanProfileType before each use, and then handed on with the profile name
        ' to the apply and save calls.
        Dim lenmScanProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum

        ' In network mode nothing can be saved without at least one checked server, so it stops
        ' here before touching the apply-to tree; both branches show the same text.
        If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

            'Check for selection
            If (HasCheckedServers() = False) Then

                'Select Domain,Computer Or Share
                If (gobjReportInfo.AllowDomainSelection = True) Then
                    MsgBox("Select Shares ", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Else
                    MsgBox("Select Shares", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                End If
                Exit Sub
            End If
        End If

        If (NTFSAuditorCommon.mGlob.GB_FullVersion = False) Then
            If ((Not gobjReportInfo.IsPermissionsReport)) Then
                If (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork) Then
                ElseIf (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) Then
                    If (cboScanProfiles.Items.Count > 0) Then
                        If (cboScanProfiles.SelectedIndex > -1) Then
                            If (Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1)) Then
                                lstrScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                            End If
                        End If
                    End If
                End If
            Else
                If (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork) Then
                    If (gobjReportInfo.AllowDomainSelection = False) Then
                        If (Not (tvwEnterprise.SelectedNode Is Nothing)) Then
                            'Select Domain, Computer Or Share
                        End If
                    Else
                    End If
                ElseIf (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) Then
                    If (cboScanProfiles.Items.Count > 0) Then
                        If (cboScanProfiles.SelectedIndex > -1) Then
                            If (Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1)) Then
                                lstrScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' When no target reports were added, the current report becomes the only target, so the
        ' save calls below that walk this tree have at least one node. A name such as "Audit
        ' Report|R7" gives InStr 13, text Mid(...,1,12) = "Audit Report" and key Mid(...,14) =
        ' "R7".
        If (tvwApplyToReports.Nodes.Count() = 0) Then
            If (InStr(gobjReportInfo.ReportName, "|") <> 0) Then
                Dim strNodename As String = Mid(gobjReportInfo.ReportName, 1, InStr(gobjReportInfo.ReportName, "|") - 1)
                Dim strKey As String = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
                ' The key becomes the node's Name, which the permissions save loop reads, while
                ' the text is what the user sees.
                tvwApplyToReports.Nodes.Add(strKey, strNodename)
            Else
                ' Without a "|" the report name is both key and text.
                tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName, gobjReportInfo.ReportName)
            End If
        End If

        If (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork) Then

            If (HasCheckedServers() = False) Then

                'Check selection domain/computer/share
                If (gobjReportInfo.AllowDomainSelection = True) Then
                    MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Else
                    MsgBox("Select a server", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                End If
                Exit Sub
            Else

                ' Runs only in network mode with at least one checked server, and before any of
                ' the saves below.
                Call Me.CollectSelectedNodes(tvwEnterprise, gobjReportInfo.IsStandardReport)
            End If
        End If
        'If dealing with domain report types, add the selected domain names to this tree
        If (gobjReportInfo.IsDomainReport) Then

            ' In network mode a domain report can be stopped by ValidateDomainSelection, which has
            ' already shown its message. Otherwise the selection is saved as schedule records for
            ' the apply-to reports, with an empty profile name and 0.
            If (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork) Then
                'Add selected domain to apply to report
                If (Not Me.ValidateDomainSelection(tvwApplyToReports, gobjReportInfo.IsDomainReport)) Then
                    Exit Sub
                Else
                    Me.SaveScheduleRecords(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", 0)
                End If
            ElseIf (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) Then
                'Add selected domain  to apply to report
                If (Not Me.CanApplyProfileToNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport)) Then
                    Exit Sub
                Else
                    'Add selected scanprofile name to apply to report

                    If (cboScanProfiles.Items.Count > 0) Then
                        ' A profile is used only when the combo has items, one is selected and its
                        ' ItemData is not -1. If any test fails, nothing is saved on this path,
                        ' yet the dialog still closes with OK.
                        If (cboScanProfiles.SelectedIndex > -1) Then
                            If (Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1)) Then
                                lstrScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                ' A False result stops the whole OK with a message before anything
                                ' is applied, so no report gets a profile without its type.
                                If (GetScanProfileType(lstrScanProfileName, lenmScanProfileType) = False) Then
                                    MsgBox("Unable to retrive profile type for " & Quotes(lstrScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                    Exit Sub
                                End If

                                ' Picks the writer by back end; the MDB and SQL variants take the
                                ' same arguments, and if BackEndDatabase is neither option nothing
                                ' is applied.
                                If ((NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB)) Then
                                    Call ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, lstrScanProfileName, lenmScanProfileType)
                                ElseIf ((NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL)) Then
                                    Call ApplyScanProfileToSelectedReportsSQL(tvwApplyToReports, _hostInputOption, lstrScanProfileName, lenmScanProfileType)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            'Add compuers for HF-84
            If (gobjReportInfo.IsPermissionsReport = False) Then
                ' For non-domain, non-permissions reports, network mode saves through
                ' SaveScheduleRecordsEx with the same arguments as the domain path. Scan-profile
                ' mode applies the profile as for domain reports, but without the
                ' CanApplyProfileToNodes check. Any other input option saves nothing.
                If (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork) Then
                    Me.SaveScheduleRecordsEx(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", 0)
                Else
                    If (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) Then
                        If (cboScanProfiles.Items.Count > 0) Then
                            If (cboScanProfiles.SelectedIndex > -1) Then
                                If (Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1)) Then
                                    lstrScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                    If (GetScanProfileType(lstrScanProfileName, lenmScanProfileType) = False) Then
                                        MsgBox("Unable to retrive profile type for " & Quotes(lstrScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                        Exit Sub
                                    End If

                                    ' Same MDB or SQL choice as for domain reports.
                                    If ((NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB)) Then
                                        Call ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, lstrScanProfileName, lenmScanProfileType)
                                    ElseIf ((NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL)) Then
                                        Call ApplyScanProfileToSelectedReportsSQL(tvwApplyToReports, _hostInputOption, lstrScanProfileName, lenmScanProfileType)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Permissions reports split on OperationMode. With False, hosts and the option are
                ' saved against the nodes of the apply-to tree. With True, they are saved under
                ' one report name: TempReportName for search reports and ReportName otherwise.
                If (gobjReportInfo.OperationMode = False) Then
                    If (_hostInputOption <> NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) Then
                        ' Any input option other than scan profile saves the hosts straight from
                        ' the trees.
                        Call Me.SaveScheduleHostInputs(tvwApplyToReports, tvwSelected, gobjReportInfo.EnumObjectType)
                    Else

                        'Add compuers for HF-84
                        If (cboScanProfiles.Items.Count > 0) Then
                            If (cboScanProfiles.SelectedIndex > -1) Then
                                If (Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1)) Then
                                    lstrScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                    If (GetScanProfileType(lstrScanProfileName, lenmScanProfileType) = False) Then
                                        MsgBox("Unable to retrive profile type for " & Quotes(lstrScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                        Exit Sub
                                    End If

                                    ' Profile hosts are flattened into strings "D" & domain & "\"
                                    ' & computer. For example, domain "CORP" with computers "FS01"
                                    ' and "FS02" gives "DCORP\FS01" and "DCORP\FS02".
                                    Dim larrayList As New List(Of String)

                                    Dim aryComputer As Object = Nothing
                                    Dim aryDomain As Object = Nothing
                                    Dim aryADDomain As Object = Nothing
                                    Dim objObservers As Object = Nothing

                                    ' If the domain lookup fails or yields Nothing, the list stays
                                    ' empty and SaveEnumObjectHosts is skipped, but the host input
                                    ' option below is still saved.
                                    If (GetDomainListForScanProfile(lstrScanProfileName, aryDomain, aryADDomain) = True) Then

                                        If (Not IsNothing(aryDomain)) Then
                                            For i As Integer = 0 To UBound(aryDomain)
                                                ' A domain whose computer lookup returns False or
                                                ' Nothing adds no hosts, and the loop goes on to the
                                                ' next domain.
                                                If (GetComputerListForScanProfile(lstrScanProfileName, aryDomain(i), aryComputer, objObservers) = True) Then
                                                    If (Not IsNothing(aryComputer)) Then
                                                        For j As Integer = 0 To UBound(aryComputer)
                                                            ' Contains keeps each string once, so a computer
                                                            ' listed twice for the same domain is saved once;
                                                            ' the check scans the whole list each time.
                                                            If Not larrayList.Contains("D" & aryDomain(i) & "\" & aryComputer(j)) Then
                                                                larrayList.Add("D" & aryDomain(i) & "\" & aryComputer(j))
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    If larrayList.Count > 0 Then
                                        ' Saves the gathered hosts against the apply-to tree under
                                        ' the report's enum object type.
                                        Call SaveEnumObjectHosts(tvwApplyToReports, gobjReportInfo.EnumObjectType, larrayList)
                                    End If

                                    If gobjReportInfo.IsPermissionsReport Then
                                        Dim strPermissionReportName As String = String.Empty

                                        ' Saves the option under the Name of every node, e.g. nodes
                                        ' named "R1" and "R2" each get it, as the hosts above are.
                                        For lintI As Integer = 0 To tvwApplyToReports.Nodes.Count - 1
                                            strPermissionReportName = tvwApplyToReports.Nodes(lintI).Name
                                            Call SaveReportHostInputOption(strPermissionReportName, Nothing, True, _hostInputOption, lstrScanProfileName, lenmScanProfileType)
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' With OperationMode True, hosts go under a single report name instead of per
                    ' tree node.
                    If (_hostInputOption <> NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) Then
                        If (gobjReportInfo.IsSearchReport) Then
                            ' Search reports are saved under TempReportName rather than
                            ' ReportName, and the same choice is made for profile hosts below.
                            Call Me.SavePermissionReportHosts(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.TempReportName)
                        Else
                            Call Me.SavePermissionReportHosts(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.ReportName)
                        End If
                    Else
                        If (cboScanProfiles.Items.Count > 0) Then
                            If (cboScanProfiles.SelectedIndex > -1) Then
                                If (Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1)) Then
                                    lstrScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    If (GetScanProfileType(lstrScanProfileName, lenmScanProfileType) = False) Then
                                        MsgBox("Unable to retrive profile type for " & Quotes(lstrScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                        Exit Sub
                                    End If

                                    ' Built exactly like larrayList in the OperationMode False
                                    ' branch, with the same "D" & domain & "\" & computer strings
                                    ' and duplicate check.
                                    Dim larrayDic As New List(Of String)

                                    Dim aryComputer As Object = Nothing
                                    Dim aryDomain As Object = Nothing
                                    Dim aryADDomain As Object = Nothing
                                    Dim objObservers As Object = Nothing


                                    If (GetDomainListForScanProfile(lstrScanProfileName, aryDomain, aryADDomain) = True) Then

                                        If (Not IsNothing(aryDomain)) Then
                                            For i As Integer = 0 To UBound(aryDomain)
                                                If (GetComputerListForScanProfile(lstrScanProfileName, aryDomain(i), aryComputer, objObservers) = True) Then
                                                    If (Not IsNothing(aryComputer)) Then
                                                        For j As Integer = 0 To UBound(aryComputer)
                                                            If Not larrayDic.Contains("D" & aryDomain(i) & "\" & aryComputer(j)) Then
                                                                larrayDic.Add("D" & aryDomain(i) & "\" & aryComputer(j))
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' An empty list, from a failed or empty lookup, saves no
                                    ' hosts, but the option below is still saved.
                                    If larrayDic.Count > 0 Then
                                        If (gobjReportInfo.IsSearchReport) Then
                                            Call Me.SaveObjectEnumHosts(gobjReportInfo.EnumObjectType, larrayDic, gobjReportInfo.TempReportName)
                                        Else
                                            Call Me.SaveObjectEnumHosts(gobjReportInfo.EnumObjectType, larrayDic, gobjReportInfo.ReportName)
                                        End If
                                    End If

                                    If gobjReportInfo.IsPermissionsReport Then
                                        Dim strPermissionReportName As String = String.Empty

                                        For lintI As Integer = 0 To tvwApplyToReports.Nodes.Count - 1
                                            strPermissionReportName = tvwApplyToReports.Nodes(lintI).Name
                                        Next
                                        ' The option is saved once for the report rather than per
                                        ' node, with Currentstep, IsSearchReport and
                                        ' TempReportName passed along.
                                        Me.SavePermissionReportHostInputOption(gobjReportInfo.ReportName, _hostInputOption, lstrScanProfileName, lenmScanProfileType, gobjReportInfo.Currentstep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)

                                    End If

                                End If

                            End If
                        End If
                    End If
                End If

            End If
        End If

        ' Reached only when no check above exited, which includes the cases where the combo tests
        ' meant nothing was saved.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns False, the Boolean default, when the report is not a domain report. For a domain
    ''' report it returns False only when a node's text is "Domains-Trust" while a host is checked
    ''' and no whole domain is. The tree is late bound, so any object exposing Nodes with
    ''' Text works, and anything else fails at run time.
    ''' </summary>
    Private Function ValidateDomainSelection(ByRef objTree As Object, ByRef blnIsDomainReport As Boolean) As Boolean

        ' i is a Short, so the loop counter cannot go past 32767 nodes.
        Dim i As Short
        ' Starts True, so a domain report whose tree has no "Domains-Trust" node passes.
        Dim bIsAllOK As Boolean = True

        ' Leaving here returns the function's default False, so OnOkClicked stops and keeps the
        ' dialog open.
        If (blnIsDomainReport = False) Then
            Exit Function
        End If

        ' The loop does not stop at the first match, so each matching node shows its own message
        ' and the result stays False.
        For i = 0 To objTree.Nodes.Count - 1
            If (objTree.Nodes(i).Text = "Domains-Trust") Then
                ' Reads the form's _hostChecked and _domainChecked flags. Although the message
                ' uses the Information style, a False result still stops OnOkClicked and keeps the
                ' dialog open.
                If (_hostChecked = True And _domainChecked = False) Then
                    MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information, "NTFS Security Auditor")
                    bIsAllOK = False
                End If
            End If
        Next

        ' True lets OnOkClicked go on to SaveScheduleRecords for the apply-to reports.
        Return bIsAllOK

    End Function
End Class
End Namespace
