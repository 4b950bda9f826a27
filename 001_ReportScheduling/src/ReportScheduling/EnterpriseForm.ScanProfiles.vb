Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form

    'Variable to know the reports are selected
    'Variable To know the host are selected


    ''' <summary>
    ''' Each report node, keyed by its Name, ends up with exactly one tblSchedules row. The delete
    ''' runs before the insert, so applying again replaces the row rather than duplicating it. Any
    ''' error is logged and ends the loop, and later nodes are left unchanged.
    ''' </summary>
    Private Sub ApplyScanProfileToSelectedReports(ByRef tvw As Object, ByRef enmHostInputOption As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, ByRef strScheduleName As String, ByRef enmDatabaseBackend As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)
        'This function store domain name 
        'and current run Ho input option (All Host / Hosts Exists In Domains)in schedule database.

        On Error GoTo ErrHandler
        Dim intcntr As Short
        Dim lstrTempString As String
        Dim lstrDomainName As String
        Dim adocn As Object = Nothing
        Dim adors As Object = Nothing

        adocn = CreateObject("ADODB.Connection")
        adors = CreateObject("ADODB.Recordset")

        If OpenConnection(adocn, GObj_DataHandler.DbName("TempScheduleInfo")) Then

            For intcntr = 0 To tvw.Nodes.Count - 1

                lstrTempString = tvw.Nodes(intcntr).Name
                'Delete old entries
                adocn.Execute("Delete from tblSchedules where [STab] = " & Quotes(lstrTempString), , adExecuteNoRecords)
                'Set enterprise scan option- i.e host input option
                SetReportHostInputOption(lstrTempString, Nothing, True, enmHostInputOption, strScheduleName, enmDatabaseBackend)

                ' The 1=2 filter opens an empty recordset only for AddNew. It is closed at the end
                ' of each pass so it can be reopened for the next node.
                If OpenRecordSet(adors, "SELECT * FROM tblSchedules WHERE 1=2", adocn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) = True Then
                    'Store Domain names and reportID
                    adors.AddNew()
                    adors("Src Name") = strScheduleName
                    ' The domain is the text before the first hyphen, e.g. "ABC-R12" gives "ABC".
                    ' A name without a hyphen is used whole.
                    If lstrTempString.Contains("-") Then
                        lstrDomainName = VB.Mid(lstrTempString, 1, InStr(lstrTempString, "-") - 1)
                    Else
                        lstrDomainName = lstrTempString
                    End If
                    adors("RLevel") = lstrDomainName
                    adors("STab") = lstrTempString
                    'Set Enterprise scan info
                    adors("Host Input Option") = enmHostInputOption
                    adors.Update()
                    adors.Close()
                End If

            Next 'set to next DC choice

        End If

ExitHandler:
        'Release Connection object
        Call CloseConnection(adors)
        Call CloseConnection(adocn)
        Exit Sub
ErrHandler:
        ' Resume ExitHandler closes both ADO objects even after an error.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "ApplyScanProfileToSelectedReports")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Returns False without a message when blnUI is False. Otherwise each "Domains-Trust" node
    ''' gets its own message and makes the result False. An empty tree returns True.
    ''' </summary>
    Private Function CanApplyScanProfile(ByRef tvwApplyToReportsTree As Object, ByRef blnUI As Boolean) As Boolean

        Dim ShowFlag As Boolean = True
        Dim intcntr As Short
        If blnUI = False Then Exit Function
        For intcntr = 0 To tvwApplyToReportsTree.Nodes.Count - 1
            'Check for the Domain-Trust not to add in selected node
            If tvwApplyToReportsTree.Nodes(intcntr).text = "Domains-Trust" Then
                Dim tstrTempString As String = "A Scan Profile cannot be applied to "
                MsgBox(tstrTempString & Quotes(tvwApplyToReportsTree.Nodes(intcntr).Text) & " report.", MsgBoxStyle.Information, "NTFS Security Auditor")
                'Reset the variable while scan option is Domain trust
                ShowFlag = False
            End If
        Next intcntr

        'Return the ShowFlag variable
        Return ShowFlag
    End Function

    ''' <summary>
    ''' An ItemData of -1 marks an entry that is not a usable profile. With an empty combo neither
    ''' button changes.
    ''' </summary>
    Private Sub UpdateButtonStates()
        If optScanOption0.Checked = True Then
            cmdOK.Enabled = True
        ElseIf optScanOption1.Checked = True Then
            If cboScanProfiles.Items.Count > 0 Then
                If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1 Then
                    cmdOK.Enabled = False
                    cmdEditProfile.Enabled = False
                Else
                    cmdOK.Enabled = True
                    cmdEditProfile.Enabled = True
                End If
            End If
        End If
    End Sub

    Private Sub EditScanProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
        'Modify scan profile
        Dim strScanProfile As String = ""
        Dim strDefaultProfile As String = ""
        If cboScanProfiles.Items.Count > 0 Then
            If cboScanProfiles.SelectedIndex >= 0 Then
                If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                    strScanProfile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                    DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(cboScanProfiles, strScanProfile, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, strDefaultProfile, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
                End If
            End If
        End If
        ' Focus is only moved back when the button can take it.
        If cmdEditProfile.Enabled = True And cmdEditProfile.Visible = True Then
            cmdEditProfile.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The dialog always opens. A selected usable profile is passed by name, otherwise an empty
    ''' string is passed.
    ''' </summary>
    Private Sub NewProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
        'Create new scan profile
        Dim strScanProfile As String = ""
        Dim strDefaultProfile As String = ""
        If cboScanProfiles.Items.Count > 0 Then
            If cboScanProfiles.SelectedIndex >= 0 Then
                If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                    strScanProfile = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                End If
            End If
        End If
        DomainTreeForms.DomainScanFunctions.InvokeScanProfileDialog(cboScanProfiles, strScanProfile, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, strDefaultProfile, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
    End Sub

    ''' <summary>
    ''' Only blnSearchReport2 affects the layout. The tree takes the place of the hidden controls,
    ''' with 100-twip gaps on the left, on the right and above the separator. At 96 DPI (15 twips
    ''' per pixel) that is about 7 pixels.
    ''' </summary>
    Private Sub LayoutSimpleMode(ByVal blnSearchReport1 As Boolean, ByVal blnSearchReport2 As Boolean)
        'Hide the scan profile group details in Enterprise dialog logic is same as the one in Domain Scan

        If blnSearchReport2 = False Then
            optScanOption0.Visible = False
            optScanOption1.Visible = False
            cboScanProfiles.Visible = False
            cmdNewProfile.Visible = False
            cmdEditProfile.Visible = False
            tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
            tvwEnterprise.Top = optScanOption0.Top
            tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
            tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
        End If

    End Sub

    ''' <summary>
    ''' The toolbar goes where the options were and the tree starts below it. Only the four listed
    ''' reports at step 2 outside OperationMode are reshaped.
    ''' </summary>
    Private Sub ApplyReportLayout(ByVal blnSearchReport1 As Boolean, ByVal blnSearchReport2 As Boolean, ByVal blnSearchReport3 As Boolean)
        If blnSearchReport3 = True Then
            If gobjReportInfo.OperationMode = False Then
                If gobjReportInfo.ReportID = "Report222" Or gobjReportInfo.ReportID = "Report223" Or gobjReportInfo.ReportID = "Report224" Or gobjReportInfo.ReportID = "Report225" Then
                    If gobjReportInfo.Currentstep = 2 Then
                        optScanOption0.Visible = False
                        optScanOption1.Visible = False
                        cboScanProfiles.Visible = False
                        cmdNewProfile.Visible = False
                        cmdEditProfile.Visible = False
                        tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
                        addstrip.Top = optScanOption0.Top
                        tvwEnterprise.Top = addstrip.Bottom
                        tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
                        tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
                    End If

                End If
            End If
        End If
        ' The Apply To button is hidden for search reports whatever the other flags are.
        If gobjReportInfo.IsSearchReport = True Then cmdApplyTo.Visible = False
    End Sub


    Private Sub OnScanOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged, optScanOption0.CheckedChanged, optScanOption1.CheckedChanged
        ' The checked option button chooses where OK takes the hosts from: the tree or the scan profile.
        _hostInputOption = If(optScanOption1.Checked, NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile, NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork)
        UpdateButtonStates()
    End Sub

    ''' <summary>
    ''' Both trees are assigned before ShowDialog so the modal dialog has them when it opens.
    ''' </summary>
    Private Sub ShowApplyToDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click
        'Apply scan profile to the selected domains
        My.Forms.ApplyToReportsForm.gApplyToReportsTree = tvwApplyToReports

        'Send the Reports Treeview from Main Screen
        My.Forms.ApplyToReportsForm.gSourceTree = gobjReportInfo.ReportsTreeview

        My.Forms.ApplyToReportsForm.ShowDialog()
    End Sub

    Private Sub CloseForm(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' tvwSelected is rebuilt from scratch on each call. sourceTree must have at least one root node.
    ''' Only root nodes and their direct children are walked.
    ''' </summary>
    Private Sub PopulateSelectedNodes(ByRef sourceTree As Object, ByRef EnterpriseOption As Boolean)
        'Fill the selected treeview when all the reports are selected
        Dim x As Windows.Forms.TreeNode
        Dim strEnterpriseNode As String
        tvwSelected.Nodes.Clear()
        x = sourceTree.Nodes(0)
        If gobjReportInfo.IsDomainReport = True Then
            While Not x Is Nothing
                If EnterpriseOption = True Then
                    If x.Checked = True Then
                        _canApply = True
                        tvwSelected.Nodes.Add(x.Name, x.Text)

                        Call SetDomainChildScanOptions(tvwApplyToReports, x.Text, 0)

                    Else
                        Call AddCheckedChildNodes(x, EnterpriseOption)
                    End If
                Else
                    If x.Checked = True Then
                        tvwSelected.Nodes.Add(x.Name, x.Text)
                    End If
                End If
                x = x.NextNode
            End While

        Else
            'if sourceTree.MaximumServerSelection = 1 then means which node is clicked that node will be added
            If gobjReportInfo.MaximumServerSelection = -1 Then
                While Not x Is Nothing
                    If x.Checked = True Then
                        If x.GetNodeCount(False) > 0 Then
                            ' Hosts are loaded only when the first child has the "torch" image
                            ' key. SetChildNodes then gives the loaded children the parent's check
                            ' state before they are collected.
                            If x.FirstNode.ImageKey = "torch" Then
                                'sourceTree.MaximumServerSelection = True filling host to treeview
                                strEnterpriseNode = "unchecked"
                                DatabaseHelper.FillTreeWithComputersForEnterPrise(tvwEnterprise, x, False, strEnterpriseNode, "", True)
                                DatabaseHelper.SetChildNodes(x, x.Checked)
                            End If
                        End If
                        AddCheckedChildNodes(x, EnterpriseOption)
                    Else
                        If x.GetNodeCount(False) > 0 Then
                            If x.FirstNode.ImageKey = "torch" Then
                                'do This if x is Not checked and node is part of tree
                            Else
                                AddCheckedChildNodes(x, EnterpriseOption)
                            End If
                        End If
                    End If
                    x = x.NextNode
                End While
            Else
                'If no option was selected/clicked/checked then add the node once
                'This will be only node, no parent-child relationship was there
                'So we simply add it...
                tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the scan option for strDomainName once per report in tvw2, skipping the
    ''' "Domains-Trust" node. Callers pass 0 for a fully checked domain and 1 after its host list
    ''' was saved.
    ''' </summary>
    Private Sub SetDomainChildScanOptions(ByRef tvw2 As Object, ByRef strDomainName As String, ByRef InScanOption As Short)
        'This subroutine is used to set the hosts to TempScheduleInfo.mdb for Reports Directly 
        Dim strNodeName As String
        Dim intcntr As Short
        For intcntr = 0 To tvw2.Nodes.Count - 1
            strNodeName = tvw2.Nodes(intcntr).Name
            If strNodeName <> "Domains-Trust" Then
                'Fill the tmpScheduInfo mdb with the domain name
                Call SetDomainScanOption(strDomainName, InScanOption, strNodeName, "", True)
            End If
        Next intcntr
    End Sub

    Private Sub AddCheckedChildNodes(ByRef y As Windows.Forms.TreeNode, ByRef EnterpriseOption As Boolean)
        'Create child nodes while clicking the parent node
        Dim blnDomainAdded As Boolean
        Dim xColl As New Collection
        Dim x As Windows.Forms.TreeNode
        ' Active Directory mode lists a domain's computers under "Domain Controllers" / "Servers/Workstations".
        If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            Call CopySelectedServersToTree(y, EnterpriseOption)
            Exit Sub
        End If
        x = y.FirstNode
        blnDomainAdded = False
        While Not x Is Nothing
            If x.Checked = True Then
                _anyNodeChecked = True
                If gobjReportInfo.IsDomainReport = True And EnterpriseOption = True Then
                    ' In domain enterprise mode only the first checked child is listed in
                    ' tvwSelected, but every checked child still goes into xColl.
                    If Not blnDomainAdded Then
                        tvwSelected.Nodes.Add(x.Name, x.Text)
                        blnDomainAdded = True
                    End If
                Else
                    tvwSelected.Nodes.Add(x.Name, x.Text)
                End If
                ' Keeps the text after the first backslash, e.g. "DOM\PC01" gives "PC01". With no
                ' backslash InStr is 0, so the whole name is kept.
                xColl.Add(Mid(x.Name, InStr(x.Name, "\") + 1))
            End If
            x = x.NextNode
        End While
        ' The host list is saved only when at least one child is checked, so an empty selection
        ' leaves the domain's stored rows as they were.
        If EnterpriseOption = True And gobjReportInfo.IsDomainReport = True Then
            If xColl.Count > 0 Then
                Call SaveDomainHostList(y.Text, xColl)
                'Apply Selected Hosts while checking the Domain Reports

                Call SetDomainChildScanOptions(tvwApplyToReports, y.Text, 1)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the stored host list for one domain. All rows for that domain are deleted, then one
    ''' row is added per host. The collection is emptied as it is written, so the caller cannot
    ''' reuse it afterwards. With Access the table prefix stays empty and the plain table name is
    ''' used. With any other backend nothing is written.
    ''' </summary>
    Private Sub SaveDomainHostList(ByRef strDomainName As String, ByRef colHostList As Collection)
        'Purpose:	To Add and Update Domain Name with AD Computer Name          
        'Arguments:	strDomainName[IN]   : It Holds Domain Name
        '			colHostList[IN]     : It Holds Computer List


        Dim lblnBackendConnection As Boolean 'To holds the stutas of DB Connection
        Dim adocn As Object = Nothing 'DB Connection Object Variable
        Dim adors As Object = Nothing 'Recordset Object Variable
        Dim lblnOpenRecordSet As Boolean 'To holds the stutas of RecordSet
        Dim lstrTableName As String = String.Empty

        lblnBackendConnection = False
        lblnOpenRecordSet = False
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            adocn = CreateObject("ADODB.Connection")
            lblnBackendConnection = OpenConnection(adocn, GObj_DataHandler.DbName("TempScheduleInfo"))
            If lblnBackendConnection = True Then
                adors = CreateObject("ADODB.Recordset")
                lblnOpenRecordSet = OpenRecordSet(adors, "Select * from tblDomainSummaryHostsList where 1=2", adocn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            lblnBackendConnection = OpenDBConnectionEx(adocn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            lstrTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            If lblnBackendConnection = True Then
                lblnOpenRecordSet = mGlob.OpenRecordsetEx(adocn, adors, "Select * from [" & lstrTableName & "tblDomainSummaryHostsList] where 1=2")
            End If
        End If
        'Check the Backend Database is connected  
        If lblnBackendConnection = True Then
            'Delete Old Entiry from DB
            adocn.Execute("Delete from [" & lstrTableName & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(strDomainName), , adExecuteNoRecords)
            'Check the Databse connection
            If lblnOpenRecordSet = True Then
                While colHostList.Count <> 0
                    'Inser Domain Name and Host Name in DB
                    adors.AddNew()
                    adors("Domain Name") = strDomainName
                    ' Collection is 1-based, so Item(1) and Remove(1) keep taking the front entry
                    ' until none are left.
                    adors("Host Name") = colHostList.Item(1)
                    adors.Update()
                    colHostList.Remove(1)
                End While
                'Close the recordset 
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(adors, True)
                Else
                    CloseRecordsetEx(adors)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                'close the database connection
                Call CloseConnection(adocn)
            Else
                CloseDBConnectionEx(adocn)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Replaces the domain's rows with one row per list entry, each with an empty host name. The
    ''' list is emptied as it is written. With an empty list the domain's rows are only deleted.
    ''' </summary>
    Private Sub InsertDomainHostPlaceholders(ByRef strDomainName As String, ByRef ArrListRemoveDomain As List(Of String))
        'Purpose:	To Remove Domain Name from Table         
        'Arguments:	strDomainName[IN]  : It Holds Domain Name

        Dim lblnBackendConnection As Boolean 'To holds the stutas of DB Connection
        Dim adocn As Object = Nothing 'DB Connection Object Variable
        Dim adors As Object = Nothing 'Recordset Object Variable
        Dim lblnOpenRecordSet As Boolean 'To holds the stutas of RecordSet
        Dim lstrTableName As String = String.Empty

        lblnBackendConnection = False
        lblnOpenRecordSet = False
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            adocn = CreateObject("ADODB.Connection")
            lblnBackendConnection = OpenConnection(adocn, GObj_DataHandler.DbName("TempScheduleInfo"))
            If lblnBackendConnection = True Then
                adors = CreateObject("ADODB.Recordset")
                lblnOpenRecordSet = OpenRecordSet(adors, "Select * from tblDomainSummaryHostsList where 1=2", adocn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            lblnBackendConnection = OpenDBConnectionEx(adocn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            lstrTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            If lblnBackendConnection = True Then
                lblnOpenRecordSet = mGlob.OpenRecordsetEx(adocn, adors, "Select * from [" & lstrTableName & "tblDomainSummaryHostsList] where 1=2")
            End If
        End If
        'Check the Backend Database is connected  
        If lblnBackendConnection = True Then
            'Delete Old Entiry from DB
            adocn.Execute("Delete from [" & lstrTableName & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(strDomainName), , adExecuteNoRecords)
            'Check the Databse connection
            If lblnOpenRecordSet = True Then
                While ArrListRemoveDomain.Count <> 0
                    'Inser Domain Name and Host Name in DB
                    adors.AddNew()
                    adors("Domain Name") = strDomainName
                    adors("Host Name") = ""
                    adors.Update()
                    ArrListRemoveDomain.RemoveAt(0)
                End While
                'Close the recordset 
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call CloseRecordset(adors, True)
                Else
                    CloseRecordsetEx(adors)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                'close the database connection
                Call CloseConnection(adocn)
            Else
                CloseDBConnectionEx(adocn)
            End If
        End If
    End Sub

End Class
End Namespace
