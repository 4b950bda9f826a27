' Handles the form's OK button. It checks that hosts or a scan profile were chosen and, when
' GB_FullVersion is False, applies the domain restriction. It then makes sure tvwApplyToReports
' lists at least one report and saves the host choice before closing. Which save routine runs
' depends on gobjReportInfo's domain, permissions and operation-mode flags, on _hostInputOption
' (network tree or scan profile) and, for scan profiles, on the back-end database. Each failed
' check exits before Me.Close, so the form stays open for the user to correct the selection.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs three phases in a fixed order: validation, which can exit early; filling the
    ''' target-report tree and selected nodes; and one save path picked by the report kind. The
    ''' order matters because every save call reads tvwApplyToReports, so the tree must hold at
    ''' least one node by then.
    ''' </summary>
    Private Sub OnApplyClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim strTemp As String
        Dim strActualReportName As String
        Dim strFriendlyReportName As String

        ' Filled by reference from DatabaseHelper.GetScanProfileType and then passed on to the
        ' apply or save calls together with the profile name.
        Dim lenumProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum

        Dim lstrDomainList As String


        ' In network mode at least one checked server is needed before any restriction check runs.
        ' The message wording depends on whether domains can be picked as well as servers.
        If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

            If Me.HasAnyCheckedServer() = False Then
                If gobjReportInfo.AllowDomainSelection = True Then
                    VB.MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Else
                    VB.MsgBox("Select a server", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                End If
                Exit Sub
            End If

        End If

        ' The restriction checks run only when GB_FullVersion is False. Permissions and other
        ' reports share the same scan-profile check but differ in how a network selection is
        ' validated.
        If NTFSAuditorCommon.mGlob.GB_FullVersion = False Then

            If gobjReportInfo.IsPermissionsReport = False Then

                If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                    ' For non-permissions reports, the whole tree selection is checked at once,
                    ' and a failure shows the restriction message and stops.
                    If Me.EnumerateAndValidateHostSelection(tvwEnterprise, False) = False Then

                        DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub

                    End If

                ElseIf _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                    ' A scan profile is checked only when the combo has items and one is selected.
                    ' With nothing selected the check is passed and the code goes on.
                    If (cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1) Then

                        ' Entries whose item data is -1 are not treated as profiles, so no
                        ' domain-list check runs for them.
                        If Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then

                            strTemp = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                            ' The combo's display text is used as the profile name to look up and
                            ' validate the profile's domain list.
                            If DatabaseHelper.IsValidScanProfileDomainList(strTemp) = False Then

                                DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                                Exit Sub

                            End If

                        End If

                    End If

                End If

            Else

                If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                    ' When domain selection is not allowed, only the tree's SelectedNode is
                    ' validated. If no node is selected, the check is skipped.
                    If gobjReportInfo.AllowDomainSelection = False Then

                        ''Allow single selection
                        If Not (tvwEnterprise.SelectedNode Is Nothing) Then

                            If (NTFSAuditorCommon.mGlob.IsValidHostSelection(tvwEnterprise.SelectedNode)) = False Then

                                DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                                Exit Sub

                            End If

                        End If

                    Else

                        ' With domain selection allowed, the same whole-tree check as for
                        ' non-permissions reports applies.
                        If Me.EnumerateAndValidateHostSelection(tvwEnterprise, False) = False Then

                            DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                            Exit Sub

                        End If

                    End If

                ElseIf _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                    If (cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1) Then

                        If Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then

                            strTemp = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                            If DatabaseHelper.IsValidScanProfileDomainList(strTemp) = False Then

                                DatabaseHelper.ShowAppEvalDomainRestrictionMessage()
                                Exit Sub

                            End If

                        End If

                    End If

                End If

            End If

        End If

        ' If no target reports were listed, the current report is added as the only target, so the
        ' save loops below always have at least one node.
        If tvwApplyToReports.Nodes.Count = 0 Then

            If (InStr(gobjReportInfo.ReportName, _
                            "|") <> 0) Then

                ' ReportName may hold two parts split by a pipe. For "Alpha|Beta", InStr gives 6,
                ' so the text before the pipe is "Alpha" and the text after it is "Beta".
                strActualReportName = Mid(gobjReportInfo.ReportName, 1, InStr(gobjReportInfo.ReportName, _
                        "|") - 1)

                strFriendlyReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, _
                        "|") + 1)

                ' TreeNodeCollection.Add(key, text) stores the part after the pipe as the node's
                ' Name and the part before it as the node's Text; later loops read Name.
                tvwApplyToReports.Nodes.Add(strFriendlyReportName, strActualReportName)

            Else

                ' Without a pipe, the whole report name becomes the node text.
                tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName)

            End If

        End If

        If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

            ' The checked-server test is repeated in network mode right before the selected nodes
            ' are gathered.
            If Me.HasAnyCheckedServer() = False Then

                If gobjReportInfo.AllowDomainSelection = True Then
                    VB.MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Else
                    VB.MsgBox("Select a server", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                End If
                Exit Sub
            End If

            ' Gathers the checked nodes of tvwEnterprise before the network-mode save calls, which
            ' are passed tvwSelected.
            Call Me.PopulateSelectedNodes(tvwEnterprise, gobjReportInfo.IsStandardReport)

        End If

        ''Ufff finally saving the reports
        If gobjReportInfo.IsDomainReport = True Then

            ' Domain reports: network mode first goes through the trusted-domain warning, while
            ' scan-profile mode must first pass CanApplyScanProfile.
            If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                ' A False result stops the save and leaves the form open.
                If WarnAboutTrustedDomains(tvwApplyToReports, _
                                          gobjReportInfo.IsDomainReport) = False Then

                    Exit Sub

                End If
                ' No profile is in use, so an empty profile name and spTypeUnknown are passed.
                Call Me.SaveHostSchedules(tvwApplyToReports, tvwSelected, _
                        gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)

            ElseIf _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                ' A False result exits before any profile is read or applied.
                If Me.CanApplyScanProfile(tvwApplyToReports, _
                        gobjReportInfo.IsDomainReport) = False Then Exit Sub


                If (cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1) Then

                    If Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then

                        strTemp = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                        ' The profile's type is needed by the apply calls. If it cannot be read,
                        ' nothing is applied and the form stays open.
                        If DatabaseHelper.GetScanProfileType(strTemp, lenumProfileType) = False Then

                            VB.MsgBox("Unable to retrive profile type for " & NTFSAuditorCommon.mGlob.Quotes(strTemp) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                            Exit Sub

                        End If

                        ' MDB and SQL back ends each have their own apply routine. For any other
                        ' back end nothing is applied, yet the form still closes.
                        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                            Call Me.ApplyScanProfileToSelectedReports(tvwApplyToReports, _
                                            _hostInputOption, strTemp, lenumProfileType)

                        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

                            Call Me.ApplyScanProfileToSelectedReports2(tvwApplyToReports, _
                                                        _hostInputOption, strTemp, lenumProfileType)

                        End If

                    End If

                End If

            End If

        Else

            ' For non-domain reports, non-permissions reports use the legacy schedule save in
            ' network mode and the same profile-apply logic as domain reports in scan-profile
            ' mode.
            If gobjReportInfo.IsPermissionsReport = False Then

                If _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                    ' Same arguments as the domain-report save but routed to
                    ' SaveHostSchedulesLegacy, again with no profile name and spTypeUnknown.
                    Call Me.SaveHostSchedulesLegacy(tvwApplyToReports, tvwSelected, _
                        gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)

                ElseIf _hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                    ' If no profile is selected here, or its item data is -1, nothing is saved and
                    ' the form still closes.
                    If (cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1) Then

                        If Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then

                            strTemp = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                            If DatabaseHelper.GetScanProfileType(strTemp, lenumProfileType) = False Then

                                VB.MsgBox("Unable to retrive profile type for " & NTFSAuditorCommon.mGlob.Quotes(strTemp) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                Exit Sub

                            End If

                            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then

                                Call Me.ApplyScanProfileToSelectedReports(tvwApplyToReports, _
                                            _hostInputOption, strTemp, lenumProfileType)

                            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then

                                Call Me.ApplyScanProfileToSelectedReports2(tvwApplyToReports, _
                                                               _hostInputOption, strTemp, lenumProfileType)

                            End If

                        End If

                    End If

                End If

            Else


                ' Permissions reports: OperationMode False writes hosts for temporary schedules
                ' through the target tree, while True writes them against a named report.
                If gobjReportInfo.OperationMode = False Then

                    If (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) = False Then

                        ' Network-mode hosts come from tvwSelected and are stored for each node in
                        ' tvwApplyToReports, keyed by the report's object type.
                        Call Me.SaveNodeHostsToTempTable(tvwApplyToReports, _
                                                         tvwSelected, _
                                                         gobjReportInfo.EnumObjectType)

                    Else

                        If (cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1) Then

                            If Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then

                                strTemp = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                If DatabaseHelper.GetScanProfileType(strTemp, lenumProfileType) = False Then

                                    VB.MsgBox("Unable to retrive profile type for " & NTFSAuditorCommon.mGlob.Quotes(strTemp) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                    Exit Sub

                                End If

                                ' Working state for expanding a scan profile into a deduplicated
                                ' list of domain-qualified computer entries.
                                Dim llstDomainList As New List(Of String)
                                Dim lstrDomains As Object
                                Dim lstrComputers As Object
                                Dim lstrInnerComputers As Object

                                Dim llngCounter As Integer
                                Dim llngInnerCounter As Integer
                                Dim llngCount As Integer
                                Dim lstrDomainName As Object

                                ' Set to Nothing first so the IsNothing checks below hold even
                                ' when the lookups assign nothing.
                                lstrDomains = Nothing
                                lstrComputers = Nothing
                                lstrInnerComputers = Nothing
                                lstrDomainName = Nothing

                                ' First lists the profile's domains, then asks for the computers
                                ' of each one. Only domains whose lookup succeeds and returns a
                                ' non-empty list add entries.
                                If (GetDomainListForScanProfile(strTemp, lstrDomains, lstrComputers)) Then
                                    If (Not IsNothing(lstrDomains)) Then
                                        ' UBound gives the last index, so each array is walked
                                        ' from 0 to its end inclusive.
                                        For llngCounter = 0 To UBound(lstrDomains)
                                            If (Me.GetComputerListForScanProfile(strTemp, lstrDomains(llngCounter), lstrInnerComputers, lstrDomainName)) Then
                                                If (Not IsNothing(lstrInnerComputers)) Then
                                                    For llngInnerCounter = 0 To UBound(lstrInnerComputers)
                                                        ' Each entry is "D", then the domain, then a
                                                        ' backslash, then the computer. Domain "CORP" with
                                                        ' computer "FS01" gives "DCORP\FS01". Entries
                                                        ' already present are skipped, so a computer listed
                                                        ' twice under the same domain is stored once.
                                                        If (Not llstDomainList.Contains("D" & lstrDomains(llngCounter) & "\" & _
                                                        lstrInnerComputers(llngInnerCounter))) Then
                                                            llstDomainList.Add("D" & lstrDomains(llngCounter) & "\" & _
                                                            lstrInnerComputers(llngInnerCounter))
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                ' The host list is stored only when the expansion produced at
                                ' least one entry. The input option below is saved either way.
                                If llstDomainList.Count > 0 Then

                                    Call Me.StoreHostListForTempSchedule(tvwApplyToReports, _
                                                                         gobjReportInfo.EnumObjectType, _
                                                                         llstDomainList)

                                End If

                                If gobjReportInfo.IsPermissionsReport = True Then

                                    lstrDomainList = String.Empty

                                    ' The option is saved under the Name of every target node.
                                    For llngCount = 0 To tvwApplyToReports.Nodes.Count - 1
                                        lstrDomainList = tvwApplyToReports.Nodes(llngCount).Name
                                        ' Saves the scan-profile choice (name and type) once for
                                        ' each target node, using the node's Name as the key.
                                        Call DatabaseHelper.SaveReportHostInputOption(lstrDomainList, Nothing, True, _hostInputOption, strTemp, lenumProfileType)
                                    Next

                                End If


                            End If

                        End If

                    End If

                Else

                    If (_hostInputOption = NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) = False Then

                        ' Search reports are saved under TempReportName and other reports under
                        ' ReportName, for both the node-based and the list-based save.
                        If gobjReportInfo.IsSearchReport = True Then

                            Call Me.SavePermissionReportHostNodes(tvwSelected, gobjReportInfo.EnumObjectType, _
                          gobjReportInfo.TempReportName)

                        Else

                            Call Me.SavePermissionReportHostNodes(tvwSelected, gobjReportInfo.EnumObjectType, _
                                                             gobjReportInfo.ReportName)
                        End If

                    Else

                        If (cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1) Then

                            If Not (VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1) Then

                                strTemp = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                If DatabaseHelper.GetScanProfileType(strTemp, lenumProfileType) = False Then

                                    VB.MsgBox("Unable to retrive profile type for " & NTFSAuditorCommon.mGlob.Quotes(strTemp) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                    Exit Sub

                                End If

                                ' Same domain and computer expansion as the OperationMode False
                                ' branch, with its own locals because the two are in different
                                ' blocks.
                                Dim llstDomainList As New List(Of String)
                                Dim lstrDomains As Object
                                Dim lstrComputers As Object
                                Dim lstrInnerComputers As Object

                                Dim llngCounter As Integer
                                Dim llngInnerCounter As Integer
                                Dim llngCount As Integer
                                Dim lstrDomainName As Object

                                lstrDomains = Nothing
                                lstrComputers = Nothing
                                lstrInnerComputers = Nothing
                                lstrDomainName = Nothing

                                ' Entries again take the form "D" + domain + "\" + computer, with
                                ' duplicates skipped.
                                If (GetDomainListForScanProfile(strTemp, lstrDomains, lstrComputers)) Then
                                    If (Not IsNothing(lstrDomains)) Then
                                        For llngCounter = 0 To UBound(lstrDomains)
                                            If (Me.GetComputerListForScanProfile(strTemp, lstrDomains(llngCounter), lstrInnerComputers, lstrDomainName)) Then
                                                If (Not IsNothing(lstrInnerComputers)) Then
                                                    For llngInnerCounter = 0 To UBound(lstrInnerComputers)
                                                        If (Not llstDomainList.Contains("D" & lstrDomains(llngCounter) & "\" & _
                                                        lstrInnerComputers(llngInnerCounter))) Then
                                                            llstDomainList.Add("D" & lstrDomains(llngCounter) & "\" & _
                                                            lstrInnerComputers(llngInnerCounter))
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                ' An empty expansion stores no host list, but the input option
                                ' below is still saved.
                                If llstDomainList.Count > 0 Then

                                    If gobjReportInfo.IsSearchReport = True Then
                                        Call Me.SavePermissionReportHostList(gobjReportInfo.EnumObjectType, llstDomainList, _
                                      gobjReportInfo.TempReportName)

                                    Else

                                        Call Me.SavePermissionReportHostList(gobjReportInfo.EnumObjectType, llstDomainList, _
                                      gobjReportInfo.ReportName)

                                    End If

                                End If

                                If gobjReportInfo.IsPermissionsReport = True Then

                                    lstrDomainList = String.Empty

                                    For llngCount = 0 To tvwApplyToReports.Nodes.Count - 1
                                        lstrDomainList = tvwApplyToReports.Nodes(llngCount).Name
                                    Next

                                    ' Unlike the OperationMode False path, the input option is
                                    ' saved once, keyed by ReportName, together with the current
                                    ' step and the search-report flag and name.
                                    Call DatabaseHelper.SavePermissionReportHostInputOption(gobjReportInfo.ReportName, _hostInputOption, strTemp, lenumProfileType, gobjReportInfo.Currentstep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)

                                End If

                            End If

                        End If

                    End If


                End If

            End If

        End If

        ' Reached only when no check exited early. Closing the form ends the apply action, even if
        ' a branch above found nothing to save.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns False to block the save when a top-level node named "Domains-Trust" is in the tree
    ''' and the form flags show a checked node that cannot be applied. viewtree is late bound, so
    ''' any object with a Nodes collection works.
    ''' </summary>
    Private Function WarnAboutTrustedDomains(ByRef viewtree As Object, ByRef isdomainreport As Boolean) As Boolean

        Dim lblnContinue As Boolean = True
        Dim lintNodeCount As Short
        Dim lnode As Object

        ' For a non-domain report the function exits before any return value is set, so it returns
        ' False. The only caller calls it for domain reports alone.
        If isdomainreport = False Then
            Exit Function
        End If

        ' Only top-level nodes are checked. An empty tree runs no iterations and returns True.
        For lintNodeCount = 0 To viewtree.Nodes.Count - 1

            lnode = viewtree.Nodes(lintNodeCount)

            ' The match is on the node's display text, not its key.
            If lnode.Text = "Domains-Trust" Then
                ' _anyNodeChecked and _canApply are form fields that are read here but set
                ' elsewhere in the class. The warning appears once for each matching node.
                If (_anyNodeChecked = True And _canApply = False) Then
                    VB.MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information, "NTFS Security Auditor")
                    lblnContinue = False
                End If

            End If

        Next

        ' Stays True unless at least one matching node hit the warning.
        WarnAboutTrustedDomains = lblnContinue

    End Function

End Class
End Namespace
