' Rebuilds the selected-hosts tree from a checked tree, saves per-report schedule rows, and
' records domain scan options and host lists in the temporary schedule database. It also validates
' targets, enables the scan-profile buttons, and compacts the layout. RefreshSelectedNodes walks
' the top-level nodes. For domain reports it either applies option 0 through
' ApplyDomainScanOptions for a checked domain, or calls SelectCheckedChildren. That routine
' collects checked hosts, saves them with SaveDomainHostSummary and applies option 1. These
' routines share gobjReportInfo, tvwSelected, tvwApplyToReports and the _domainSelectionMade and
' _hasPendingServerChange flags.
Imports NTFSAuditorCommon.mGlob
Imports NTFSAuditorCommon.ResourceDL
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.ADConnectionManager
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Namespace ReportScheduling
    Partial Friend Class DomainTreeForm
        Inherits System.Windows.Forms.Form

        'Caller fills the object before showing Me
        '        1)Caller must provide Input on Host selection based on Operation Mode (Between Enterprise and Domains[Boolean])
        '        2)For Domains, caller must use the following format- DomainsHostInputOption
        '           eg(1,0) [different reports-different combination]
        '        3)For Enterprise, caller must use the following format- EnterpriseHostInputOption
        '           eg(1,1,1) [different reports-different combination]
        'Caller gets the following information in this object
        '        1)The User Selection
        '        2)Host Input Option-As explained earlier

        Private Sub ApplyScanProfileToSelectedReports(ByRef tvwSelectedNodes As Object, ByRef HostInputOption As ReportConstants.HostInputOption2, ByRef ScheduleName As String, ByRef bHerited As ReportConstants.HostListType)
            ' Any error is logged and control resumes at CleanExit. A failure partway through the
            ' loop leaves earlier reports already rewritten and later ones untouched.
            On Error GoTo ErrHnd
            Dim i As Short
            Dim strApplyToReportName As String
            Dim strReportName As String
            Dim conTemp As Object
            Dim rscheduleinfo As Object
            ' Late-bound ADO objects. The one recordset object is reopened and closed for each
            ' report in the loop.
            conTemp = CreateObject("ADODB.Connection")
            rscheduleinfo = CreateObject("ADODB.Recordset")

            ' If the temporary schedule database cannot be opened, nothing is written and control
            ' falls through to cleanup.
            If DatabaseHelper.OpenConnection(conTemp, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) Then
                'For a selected Node, apply the Scan Profile
                For i = 0 To tvwSelectedNodes.Nodes.Count - 1

                    ' The node Name is the report key. It is used both for the delete and as the
                    ' STab value inserted below.
                    strApplyToReportName = tvwSelectedNodes.Nodes(i).Name

                    ' Clearing this report's schedule rows first means the insert below leaves one
                    ' row per report instead of adding a duplicate each time.
                    conTemp.Execute("Delete from tblSchedules where [STab] = " & DatabaseHelper.Quotes(strApplyToReportName), , adExecuteNoRecords)

                    ' The host input option is recorded through the helper before the schedule row
                    ' is inserted, using the same ScheduleName and bHerited values.
                    Call DatabaseHelper.SetReportHostInputOption(strApplyToReportName, Nothing, True, HostInputOption, ScheduleName, bHerited)

                    ' The "WHERE 1=2" condition returns no rows. It yields an empty updatable
                    ' recordset whose only use is AddNew against the table's columns.
                    If DatabaseHelper.OpenRecordSet(rscheduleinfo, "SELECT * FROM tblSchedules WHERE 1=2", conTemp, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic) Then
                        rscheduleinfo.AddNew()
                        rscheduleinfo("Src Name") = ScheduleName
                        ' RLevel is the text before the first hyphen, so "Report12-Shares" gives
                        ' "Report12". A name with no hyphen is stored whole. A leading hyphen
                        ' gives an empty string, because Mid is asked for 0 characters.
                        If strApplyToReportName.Contains("-") Then
                            strReportName = Mid(strApplyToReportName, 1, InStr(strApplyToReportName, "-") - 1)
                        Else
                            strReportName = strApplyToReportName
                        End If

                        rscheduleinfo("RLevel") = strReportName
                        rscheduleinfo("STab") = strApplyToReportName

                        ' The enum is stored as its numeric value.
                        rscheduleinfo("Host Input Option") = HostInputOption
                        rscheduleinfo.Update()
                        ' Closing after each insert lets the next iteration reopen the same
                        ' recordset object.
                        rscheduleinfo.Close()

                    End If
                Next
            End If

CleanExit:
            ' This runs on both the success path and the error path. The recordset is released
            ' through the same helper as the connection.
            DatabaseHelper.CloseConnection(rscheduleinfo)
            DatabaseHelper.CloseConnection(conTemp)
            Exit Sub
ErrHnd:
            ' Failure is only logged, and the caller gets no indication that some reports were not
            ' written.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReports")
            Resume CleanExit

        End Sub

        ''' <summary>
        ''' Returns True unless ValidateSelection is set and a node's Text is "Domains-Trust". The
        ''' loop does not stop at the first match, so each such node produces its own message. With
        ''' ValidateSelection False, no nodes are examined.
        ''' </summary>
        Private Function ValidateScanProfileTargets(ByRef tvwSelectedNodes As Object, ByRef ValidateSelection As Boolean) As Boolean
            Dim blnReportsAreValid As Boolean
            Dim i As Short

            blnReportsAreValid = True

            If ValidateSelection = True Then
                For i = 0 To tvwSelectedNodes.Nodes.Count - 1

                    ' The match is on Text here, while ApplyDomainScanOptions compares Name
                    ' against the same string.
                    If tvwSelectedNodes.Nodes(i).text = "Domains-Trust" Then
                        MsgBox("A Scan Profile cannot be applied to " & _
                            DatabaseHelper.Quotes(tvwSelectedNodes.Nodes(i).Text) & " report.", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "NTFS Security Auditor")

                        blnReportsAreValid = False
                    End If

                Next

            End If

            ValidateScanProfileTargets = blnReportsAreValid

        End Function

        'This checks to ensure that the scan profile new/edit buttons are enabled or disabled appropriately
        Private Sub UpdateScanOptionButtons()

            ' The first option always enables OK and leaves the edit button as it is. With the
            ' second option and an empty combo, neither button changes.
            If optScanOption0.Checked = True Then
                cmdOK.Enabled = True
            ElseIf optScanOption1.Checked = True AndAlso cboScanProfiles.Items.Count > 0 Then
                'Index is -1 when no item is selected
                'ItemData is -1 when no items present in the then currently selected Profile type
                If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1 Then
                    ' OK and Edit are switched together, so the dialog can only proceed when a
                    ' real profile entry is selected.
                    cmdOK.Enabled = False
                    cmdEditProfile.Enabled = False
                Else
                    cmdOK.Enabled = True
                    cmdEditProfile.Enabled = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' The profile dialog opens in edit mode only for a real selection (index 0 or more and
        ''' ItemData not -1). The combo itself is handed to the helper along with the selected text.
        ''' </summary>
        Private Sub EditScanProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
            Dim strDefaultText As String = ""

            Dim strSelectedItemText As String = ""

            If cboScanProfiles.Items.Count > 0 Then
                If cboScanProfiles.SelectedIndex >= 0 Then
                    If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                        strSelectedItemText = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                        DatabaseHelper.InvokeScanProfileDialog(cboScanProfiles, strSelectedItemText, ReportConstants.DispositionType.spDispositionEditExisting, strDefaultText, 1)
                    End If
                End If
            End If

            ' Focus is returned to the edit button only when it can accept focus.
            If cmdEditProfile.Enabled And cmdEditProfile.Visible = True Then
                cmdEditProfile.Focus()
            End If

        End Sub

        ''' <summary>
        ''' Unlike edit, this always opens the dialog in create mode, even with an empty combo. The
        ''' current real selection's text is passed along, or an empty string if there is none.
        ''' </summary>
        Private Sub NewScanProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
            Dim strDefaultText As String = ""
            Dim strSelectedItemText As String = ""

            'selected item is stored in default for Edit Profile
            If cboScanProfiles.Items.Count > 0 Then
                If cboScanProfiles.SelectedIndex >= 0 Then
                    If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                        strSelectedItemText = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                    End If
                End If
            End If

            DatabaseHelper.InvokeScanProfileDialog(cboScanProfiles, strSelectedItemText, ReportConstants.DispositionType.spDispositionCreateNew, strDefaultText, 1)

        End Sub

        ''' <summary>
        ''' When enterprise input is not allowed, the scan-option controls are hidden and the tree
        ''' is stretched over the space they used.
        ''' </summary>
        Private Sub LayoutEnterpriseTreeCompact(ByVal operationMode As Boolean, ByVal EnterpriseInputAllowed As Boolean)

            If EnterpriseInputAllowed = False Then

                optScanOption0.Visible = False
                optScanOption1.Visible = False
                cboScanProfiles.Visible = False
                cmdNewProfile.Visible = False
                cmdEditProfile.Visible = False

                ' Sizes are worked in twips and converted to pixels, with a 100-twip margin at the
                ' left, above FraSeparator and at the right. Example: separator top 3000 and tree
                ' top 600 give a height of 3000 - (600 + 100) = 2300 twips.
                tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
                ' The tree takes the top of the now-hidden option button, so it moves up into the
                ' freed row.
                tvwEnterprise.Top = optScanOption0.Top
                tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
                tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
            End If

        End Sub

        ''' <summary>
        ''' Compacts the layout only at step 2 of support reports Report222 to Report225 when not in
        ''' operation mode. Here addstrip takes over the option row and the tree starts at its
        ''' bottom edge.
        ''' </summary>
        Private Sub ApplyReportLayout(ByVal operationMode As Boolean, ByVal EnterpriseInputAllowed As Boolean, ByVal supportReport As Boolean)

            If supportReport AndAlso Not gobjReportInfo.OperationMode AndAlso (gobjReportInfo.ReportID = "Report222" Or gobjReportInfo.ReportID = "Report223" Or gobjReportInfo.ReportID = "Report224" Or gobjReportInfo.ReportID = "Report225") AndAlso gobjReportInfo.Currentstep = 2 Then

                optScanOption0.Visible = False
                optScanOption1.Visible = False
                cboScanProfiles.Visible = False
                cmdNewProfile.Visible = False
                cmdEditProfile.Visible = False

                tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
                addstrip.Top = optScanOption0.Top
                tvwEnterprise.Top = addstrip.Bottom
                tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
                tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
            End If

            ' Search reports hide Apply To whether or not the layout was compacted.
            If gobjReportInfo.IsSearchReport Then
                cmdApplyTo.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Re-evaluates the OK and Edit buttons each time the profile selection changes.
        ''' </summary>
        Private Sub HandleScanOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged
            UpdateScanOptionButtons()
        End Sub

        ''' <summary>
        ''' tvwApplyToReports, handed to the modal dialog here, is the same tree later passed to
        ''' ApplyDomainScanOptions.
        ''' </summary>
        Private Sub ShowApplyToDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click
            frmApplyTo.gApplyToReportsTree = tvwApplyToReports
            frmApplyTo.gSourceTree = gobjReportInfo.ReportsTreeview
            frmApplyTo.ShowDialog()
        End Sub

        Private Sub CancelDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
            ' The result is set before closing, so the caller sees Cancel.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        'Read this sub before modifying it
        'It's stupendously complicated and works great as is
        Private Sub RefreshSelectedNodes(ByRef tvwNodeCollection As Object, ByRef blnChildsOnly As Boolean)
            ' Walks the root nodes of tvwNodeCollection through NextNode, starting at its first
            ' node. The gathered selection goes into tvwSelected.
            Dim objTVWNode As System.Windows.Forms.TreeNode

            ' The selection is rebuilt from scratch on every call, so repeated calls do not
            ' accumulate duplicates.
            tvwSelected.Nodes.Clear()
            'In the TVW Enterprise Check stuff from the Operation mode has been set
            'Here hosts have been selected,whether the pick is childs of parent or parents by themselves
            'If pick be parents,get the child names also
            'Ofcourse if pick of Parent ,then automatically children are also picked

            objTVWNode = tvwNodeCollection.Nodes(0)

            ' Domain reports with childs-only: a checked domain is taken whole and gets scan
            ' option 0 for every report, and an unchecked domain is searched for checked hosts.
            ' Without childs-only, only checked top-level nodes are added.
            If gobjReportInfo.IsDomainReport Then
                Do While Not objTVWNode Is Nothing
                    If blnChildsOnly Then
                        If objTVWNode.Checked Then
                            'Instead of Target ,check for trust upwards in the tree
                            _domainSelectionMade = True
                            tvwSelected.Nodes.Add(objTVWNode.Name, objTVWNode.Text)
                            Call ApplyDomainScanOptions(tvwApplyToReports, objTVWNode.Text, 0)
                        Else
                            Call SelectCheckedChildren(objTVWNode, blnChildsOnly)
                        End If
                    Else
                        If objTVWNode.Checked Then
                            'Instead of Target ,check for trust upwards in the tree
                            tvwSelected.Nodes.Add(objTVWNode.Name, objTVWNode.Text)
                        End If
                    End If
                    objTVWNode = objTVWNode.NextNode
                Loop
            Else
                ' With -1, every root is walked for checks. Any other value adds only the tree's
                ' SelectedNode as the single selection.
                If gobjReportInfo.MaximumServerSelection = -1 Then

                    Do While Not objTVWNode Is Nothing
                        If objTVWNode.Checked Then
                            If objTVWNode.GetNodeCount(False) > 0 Then
                                ' When the first child carries the "torch" image key, the node's
                                ' computers are filled in and the children are set to the parent's
                                ' check state before collection. This way a checked parent picks
                                ' up all its hosts.
                                If objTVWNode.FirstNode.ImageKey = "torch" Then
                                    Call DatabaseHelper.FillTreeWithComputersEX(tvwEnterprise, objTVWNode, False, "unchecked", "", True)
                                    Call DatabaseHelper.SetChildNodes(objTVWNode, objTVWNode.Checked)
                                End If
                            End If
                            'Instead of Target ,check for trust upwards in the tree
                            Call SelectCheckedChildren(objTVWNode, blnChildsOnly)
                        Else
                            If objTVWNode.GetNodeCount(False) > 0 Then
                                ' An unchecked parent is descended into only when its first child
                                ' is not "torch".
                                If Not objTVWNode.FirstNode.ImageKey = "torch" Then
                                    Call SelectCheckedChildren(objTVWNode, blnChildsOnly)
                                End If
                            End If
                        End If
                        objTVWNode = objTVWNode.NextNode
                    Loop
                Else
                    ' This branch reads tvwEnterprise, not tvwNodeCollection, and needs a
                    ' SelectedNode to exist.
                    tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Records the scan option for the target domain against each report node in the given
        ''' tree, skipping the node Named "Domains-Trust". Callers pass 0 for a whole-domain pick
        ''' and 1 when specific hosts were picked.
        ''' </summary>
        Private Sub ApplyDomainScanOptions(ByRef tvwWhoseNodes As Object, ByRef strTargetName As String, ByRef intScanoption As Short)
            For i As Short = 0 To tvwWhoseNodes.Nodes.Count - 1
                Dim strComputerName As String = tvwWhoseNodes.Nodes(i).Name
                If strComputerName <> "Domains-Trust" Then
                    DatabaseHelper.SetDomainScanOption(strTargetName, intScanoption, strComputerName, "", True)
                End If
            Next i
        End Sub

        ''' <summary>
        ''' The walk starts at the first child's first child and follows its siblings. So the hosts
        ''' examined are those listed under the node's first child.
        ''' </summary>
        Private Sub SelectCheckedChildren(ByRef objTvwNode As System.Windows.Forms.TreeNode, ByRef blnChildsOnly As Boolean)
            Dim objTVWChildNode As System.Windows.Forms.TreeNode
            Dim colNodeList As New Collection
            'If childs only is true and the report is a domain report, the parent is added to the selection once only
            'otherwise every checked child is added to the selection
            objTVWChildNode = objTvwNode.Nodes(0).FirstNode
            Dim blnHostsAdded As Boolean
            blnHostsAdded = False
            Do While Not objTVWChildNode Is Nothing
                If objTVWChildNode.Checked Then
                    'Instead of Target ,check for trust upwards in the tree
                    _hasPendingServerChange = True
                    ' For childs-only domain reports, only the first checked host is added to
                    ' tvwSelected and stands for the domain. Otherwise each checked host is added.
                    If gobjReportInfo.IsDomainReport And blnChildsOnly Then
                        If blnHostsAdded = False Then
                            tvwSelected.Nodes.Add(objTVWChildNode.Name, objTVWChildNode.Text)
                            blnHostsAdded = True
                        End If
                    Else
                        tvwSelected.Nodes.Add(objTVWChildNode.Name, objTVWChildNode.Text)
                    End If
                    'Add these to the list ,which we need to set
                    colNodeList.Add(Mid(objTVWChildNode.Name, InStr(objTVWChildNode.Name, "\") + 1))
                End If
                ' Each collected entry is the name after the first backslash: "DOM\HOST1" gives
                ' "HOST1". With no backslash, InStr returns 0 and the whole name is kept.
                objTVWChildNode = objTVWChildNode.NextNode
            Loop
            ' Hosts are saved and option 1 applied only when at least one checked host was found,
            ' so a domain with none keeps whatever it already had.
            If blnChildsOnly And gobjReportInfo.IsDomainReport Then
                If colNodeList.Count > 0 Then
                    Call SaveDomainHostSummary(objTvwNode.Text, colNodeList)
                    Call ApplyDomainScanOptions(tvwApplyToReports, objTvwNode.Text, 1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces the stored host list for one domain. Existing rows are deleted, then one row is
        ''' inserted per name in the collection.
        ''' </summary>
        Private Sub SaveDomainHostSummary(ByRef strTargetName As String, ByRef colUncheckedHosts As Collection)
            Dim blnTargetHasChildren As Boolean
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            blnTargetHasChildren = False
            Dim blnRecordsetopen As Boolean
            Dim strTempName As String = String.Empty

            objADOConnection = Nothing
            objADORecordSet = Nothing

            blnRecordsetopen = False

            ' Only BackEndDatabase values MDB and SQL are handled. Any other value
            ' leaves blnTargetHasChildren False and nothing is written.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objADOConnection = CreateObject("ADODB.Connection")
                blnTargetHasChildren = DatabaseHelper.OpenConnection(objADOConnection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))

                If blnTargetHasChildren Then
                    objADORecordSet = CreateObject("ADODB.Recordset")
                    blnRecordsetopen = DatabaseHelper.OpenRecordSet(objADORecordSet, "Select * from tblDomainSummaryHostsList where 1=2", objADOConnection, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' For SQL, the table name is prefixed with the resource name. For MDB, strTempName
                ' stays empty, so the bracketed name is just the table.
                blnTargetHasChildren = DatabaseHelper.OpenDBConnectionEx(objADOConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                strTempName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
                If blnTargetHasChildren Then
                    blnRecordsetopen = mGlob.OpenRecordsetEx(objADOConnection, objADORecordSet, "Select * from [" & strTempName & "tblDomainSummaryHostsList] where 1=2")
                End If
            End If

            If blnTargetHasChildren Then
                'Delete the entries corresponding to this domain
                objADOConnection.Execute("Delete from [" & strTempName & "tblDomainSummaryHostsList" & "] where [Domain Name] = " & DatabaseHelper.Quotes(strTargetName), , adExecuteNoRecords)
                If blnRecordsetopen Then
                    ' Removing item 1 on each pass consumes the collection, so the caller's
                    ' collection is empty afterwards.
                    Do While colUncheckedHosts.Count <> 0
                        objADORecordSet.AddNew()
                        objADORecordSet("Domain Name") = strTargetName
                        objADORecordSet("Host Name") = colUncheckedHosts.Item(1)
                        objADORecordSet.Update()
                        colUncheckedHosts.Remove(1)
                    Loop
                    ' Each backend is closed with its own helper, matching how it was opened
                    ' above.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        DatabaseHelper.CloseRecordset(objADORecordSet, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(objADORecordSet)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    DatabaseHelper.CloseConnection(objADOConnection)
                Else
                    DatabaseHelper.CloseDBConnectionEx(objADOConnection)
                End If
            End If

        End Sub

    End Class
End Namespace
