Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorCommon
Namespace ReportScheduling
''' <summary>
''' Report pages of the Power Export wizard: the report trees' clicks, the Next button, the
''' reports and criteria saved with the task. Where its sibling ArchiveExportForm has the same
''' job (SaveScheduledReport, SaveReportCriteria, OnDomainNodeClick/OnServerNodeClick,
''' OnReportTreeNodeMouseClick, UpdateNextButtonState) the code is that, on this form's members.
''' </summary>
Partial Friend Class PowerExportForm
    ''' <summary>A domain report clicked: the grid shows the domains chosen for it.</summary>
    Private Sub tvwDomainReports_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomainReports.NodeMouseClick
        If eventArgs.Node Is Nothing Then Exit Sub
        tvwDomainReports.SelectedNode = eventArgs.Node
        LoadDomainsIntoGrid(grdDomains, eventArgs.Node.Name, _isStandardReport)
    End Sub

    ''' <summary>A server report clicked: the grid shows the servers chosen for it.</summary>
    Private Sub tvwServerReports_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwServerReports.NodeMouseClick
        If eventArgs.Node Is Nothing Then Exit Sub
        tvwServerReports.SelectedNode = eventArgs.Node
        LoadComputerRows(grdServers, eventArgs.Node.Name, _isStandardReport)
    End Sub

    ''' <summary>
    ''' A report of the first page clicked (or ticked by LoadScheduledReports): a category ticks
    ''' or clears its reports, a report updates its category's tick; a report of the permission
    ''' list (image "Report") is selected. Next then follows the selection.
    ''' </summary>
    Private Sub tvwReports_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwReports.NodeMouseClick
        Dim objNode As TreeNode = eventArgs.Node
        If objNode Is Nothing Then Exit Sub
        _isExportEnabled = True
        If objNode.ImageKey = "Report" OrElse Not tvwReports.CheckBoxes Then
            tvwReports.Focus()
            tvwReports.SelectedNode = objNode
        ElseIf objNode.GetNodeCount(False) = 0 Then
            If objNode.Parent IsNot Nothing Then DatabaseHelper.SetParentNodeCheckBox(objNode)
        Else
            DatabaseHelper.SetChildNodesCheckBox(objNode, objNode.Checked)
            If objNode.Parent IsNot Nothing Then DatabaseHelper.SetParentNodeCheckBox(objNode)
        End If
        DisplayNextButton()
    End Sub

    ''' <summary>Selects a report tree's first node and shows its hosts, as a click on it would.</summary>
    Private Sub SelectFirstTreeNode(ByVal objTree As TreeView)
        If objTree.Nodes.Count = 0 Then Exit Sub
        objTree.SelectedNode = objTree.Nodes(0)
        Dim args As New TreeNodeMouseClickEventArgs(objTree.Nodes(0), MouseButtons.None, 0, 0, 0)
        If objTree Is tvwDomainReports Then
            tvwDomainReports_NodeMouseClick(objTree, args)
        ElseIf objTree Is tvwServerReports Then
            tvwServerReports_NodeMouseClick(objTree, args)
        End If
    End Sub

    ''' <summary>
    ''' Next on the first page needs a report: a ticked report of the check list, or a selected
    ''' one of the permission list; on later pages it is always enabled.
    ''' </summary>
    Private Sub DisplayNextButton()
        If _currentStep2 <= 1 Then
            If tvwReports.CheckBoxes Then
                cmdNext.Enabled = AnyReportChecked(tvwReports.Nodes)
            Else
                cmdNext.Enabled = (tvwReports.SelectedNode IsNot Nothing AndAlso tvwReports.SelectedNode.GetNodeCount(False) = 0)
            End If
        Else
            cmdNext.Enabled = True
        End If
    End Sub

    Private Function AnyReportChecked(ByVal objNodes As TreeNodeCollection) As Boolean
        For Each objNode As TreeNode In objNodes
            If objNode.GetNodeCount(False) = 0 Then
                If objNode.Checked Then Return True
            ElseIf AnyReportChecked(objNode.Nodes) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>After a report category is chosen: Next as the report list allows (DisplayNextButton).</summary>
    Private Sub ShowNextStep()
        DisplayNextButton()
    End Sub

    ''' <summary>
    ''' The pages of a permission-report task. They follow the same step layout as the other
    ''' built-in reports (ShowStepPanels already holds the share-list page these reports use).
    ''' </summary>
    Private Sub ShowPermissionStepPanels()
        ShowStepPanels()
    End Sub

    ''' <summary>
    ''' The criteria descriptions of the reports in the task being edited (tblCriteria1/2 of
    ''' TempScheduleInfo through DatabaseHelper.GetCriteriaSettings, described by 005's Reports),
    ''' kept by report for the criteria page (ShowReportCriteria).
    ''' </summary>
    Private Sub LoadReportsListWithCriteriaEx()
        Try
            If _criteriaDescriptions Is Nothing Then _criteriaDescriptions = New Collection
            Dim objReports As New NTFSAuditorManager.Reports
            objReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            For Each strReportID As String In CheckedReportIDs(tvwReports.Nodes)
                Dim Criteria1 As Object = Nothing
                Dim Criteria2 As Object = Nothing
                StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & strReportID
                DatabaseHelper.GetCriteriaSettings(strReportID, Criteria1, Criteria2, "")
                If Criteria1 Is Nothing Then Continue For
                Dim objSettings As New ReportExportSettings
                objSettings.ReportName = strReportID
                objSettings.CriteriaDesc = objReports.GetCriteriaDescription(strReportID, Criteria1, Criteria2, False)
                If _criteriaDescriptions.Contains(strReportID) Then _criteriaDescriptions.Remove(strReportID)
                _criteriaDescriptions.Add(objSettings, strReportID)
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "LoadReportsListWithCriteriaEx")
        End Try
    End Sub

    ''' <summary>First visit of the report page: the criteria of the task's reports (LoadReportsListWithCriteriaEx).</summary>
    Private Sub InitializeReportList()
        LoadReportsListWithCriteriaEx()
    End Sub

    Private Function CheckedReportIDs(ByVal objNodes As TreeNodeCollection) As List(Of String)
        Dim result As New List(Of String)
        For Each objNode As TreeNode In objNodes
            If objNode.GetNodeCount(False) = 0 Then
                If objNode.Checked AndAlso objNode.Name.StartsWith("Report") Then result.Add(objNode.Name)
            Else
                result.AddRange(CheckedReportIDs(objNode.Nodes))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Writes the reports of a report page (one per node) into tblScheduledReports with the
    ''' delivery options (SaveScheduledReport).
    ''' </summary>
    Private Sub ReplaceAllReportsInTask(ByVal objTree As TreeView, ByVal blnIsStandard As Boolean, ByVal blnIsBothReports As Boolean)
        For Each objNode As TreeNode In objTree.Nodes
            SaveScheduledReport(objNode.Name, blnIsStandard, blnIsBothReports, objNode.Text, objNode.Text)
        Next
    End Sub

    ''' <summary>Finish from the built-in report pages: the same as ReplaceAllReportsInTask.</summary>
    Private Sub RefreshReportTree(ByVal objTree As TreeView, ByVal blnIsStandard As Boolean, ByVal blnIsBothReports As Boolean)
        ReplaceAllReportsInTask(objTree, blnIsStandard, blnIsBothReports)
    End Sub

    Private Sub SaveScheduledReport(ByRef mszHandMString As String, ByRef blnSend As Boolean, ByRef blnisBothReports As Boolean, Optional ByRef mszFileName As String = "", Optional ByRef mvTitle As Object = Nothing)
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        adoCon = CreateObject("ADODB.Connection")
        If NTFSAuditorCommon.mGlob.OpenConnection(adoCon, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) Then
            adoRs = CreateObject("ADODB.Recordset")
            ' The 1=2 filter returns no rows. The recordset is opened only so that AddNew has the
            ' table's columns.
            If NTFSAuditorCommon.mGlob.OpenRecordSet(adoRs, "Select * from tblScheduledReports where 1=2", adoCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic) Then
                If blnisBothReports Then
                    Dim strsql As String
                    strsql = "Select [Report Name] from tblScheduledReports where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(mszHandMString)
                    ' The shared-report row is inserted only when none exists by that name, so
                    ' existing settings for it are left untouched.
                    If Not DatabaseHelper.HasData(strsql, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) Then
                        adoRs.AddNew()
                        adoRs("Report Name") = mszHandMString
                        adoRs("Export") = "Y"
                        adoRs("Export Path") = mGlob.CurrentPath("Export", True)
                        adoRs("Export Format") = "HTML"
                        adoRs("Print") = "N"
                        adoRs("Printer") = _defaultPrinter
                        adoRs("Email") = "N"
                        adoRs("Email Format") = "HTML"
                        adoRs("Mail Subject") = "Reports generated by NTFS Security Auditor"
                        adoRs("Mail Body") = "Please find the attached report generated by NTFS Security Auditor"
                        adoRs("Is Zip") = "Y"
                        ' File name and title are stored only when blnSend is False.
                        If Not blnSend Then
                            adoRs("File Name") = mszFileName
                            adoRs("Report Title") = mvTitle
                        End If
                        adoRs.Update()
                    End If
                Else
                    Dim ArryAddresses As New List(Of String)
                    Dim strSendIDs As String = String.Empty
                    Dim strSendID As String
                    ArryAddresses = GetEmailAddress(_deliveryOptions.SentAddress)
                    ' Delete-then-insert keeps exactly one row per report name with the current
                    ' export options.
                    adoCon.Execute("Delete from tblScheduledReports where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(mszHandMString))
                    adoRs.AddNew()
                    adoRs("Report Name") = mszHandMString
                    adoRs("Export") = IIf(_deliveryOptions.ExportReport = True, "Y", "N")
                    adoRs("Print") = IIf(_deliveryOptions.PrintReport = True, "Y", "N")
                    adoRs("Export Path") = _deliveryOptions.ExportPath
                    adoRs("Export Format") = _deliveryOptions.ExportFormat
                    adoRs("Printer") = _deliveryOptions.PrinterName
                    adoRs("Email") = IIf(_deliveryOptions.EmailReport = True, "Y", "N")
                    adoRs("Email Format") = _deliveryOptions.EmailFormat
                    adoRs("Display Name") = _deliveryOptions.DisplayName
                    ' Joins the addresses with ";" and drops the leading one: ["a", "b"] gives
                    ' ";a;b" and then "a;b". With no parsed addresses, the raw SentAddress text is
                    ' stored as it stands.
                    If ArryAddresses.Count > 0 Then
                        For Each strSendID In ArryAddresses
                            strSendIDs = strSendIDs & ";" & strSendID
                        Next
                        If strSendIDs.EndsWith(";") Then
                            strSendIDs = strSendIDs.Remove(strSendIDs.Length - 1, 1)
                        End If
                        If strSendIDs.StartsWith(";") Then
                            strSendIDs = strSendIDs.Remove(0, 1)
                        End If
                    Else
                        strSendIDs = _deliveryOptions.SentAddress
                    End If
                    adoRs("To Address") = strSendIDs
                    adoRs("From Address") = NTFSAuditorCommon.mGlob.strfromaddress
                    adoRs("Mail Subject") = NTFSAuditorCommon.mGlob.strmailsubject
                    adoRs("Mail Body") = NTFSAuditorCommon.mGlob.strmailbody
                    adoRs("SMTP Server") = NTFSAuditorCommon.mGlob.strmailserver
                    If _deliveryOptions.IsZip Then
                        adoRs("Is Zip") = "Y"
                    Else
                        adoRs("Is Zip") = "N"
                    End If
                    If Not blnSend Then
                        adoRs("File Name") = mszFileName
                        adoRs("Report Title") = mvTitle
                    End If
                    adoRs.Update()
                    ' Cleared only on this replace path, after the row is written.
                    _deliveryOptions.IsDirty = False
                End If
                NTFSAuditorCommon.mGlob.CloseRecordset(adoRs, True)
            End If
            NTFSAuditorCommon.mGlob.CloseConnection(adoCon)
        End If
    End Sub

    Private Sub SaveReportSettingsToDatabase(ByRef ConnectionObject As Object, ByRef ReportID As String, ByRef Criteria As Object, ByRef UseCriteria As Boolean, ByRef CriteriaDesc As String, ByVal table As String, Optional ByRef Criteria2 As Object = Nothing, Optional ByRef CustomList As Object = Nothing)
        ' Any failing statement is skipped and the method carries on, so callers never see an
        ' error.
        On Error Resume Next
        'Saves the criteria set up for a report in tblCriteria1, tblCriteria2 and tbltCustomList.

        Dim Cnt1Max As Short, Cnt2Max As Short, PosPipe As Short, TextMain As String
        Dim TagMain As String, RecCount As Short

        Dim AuditCriteria As New ReportExportSettings

        ' 0 is the closed connection state; nothing is written or cached then.
        If ConnectionObject.state = 0 Then Exit Sub
        ' When UseCriteria is True, only index 0 is written and existing rows are kept. When
        ' False, this report's rows are deleted first so that every entry is rewritten.
        If UseCriteria Then
            Cnt1Max = 0
            Cnt2Max = 0
        Else
            Cnt1Max = UBound(Criteria)
            If Not IsNothing(Criteria2) Then
                Cnt2Max = UBound(Criteria2)
            End If
            ' 128 is adExecuteNoRecords, since these statements return no rows.
            ConnectionObject.Execute("Delete from [" & table & "tblCriteria1] where [ReportID] = " & Quotes(ReportID), , 128S)
            ConnectionObject.Execute("Delete from [" & table & "tblCriteria2] where [ReportID] = " & Quotes(ReportID), , 128S)
        End If

        ' Rows already present for this report are not duplicated.
        If Not HasData("Select [Criteria1] from [" & table & "tblCriteria1] where ReportID = " & Quotes(ReportID), GObj_DataHandler.DbName("TempScheduleInfo")) Then
            For RecCount = 0 To Cnt1Max
                ConnectionObject.Execute("Insert into [" & table & "tblCriteria1] ([ReportID], [Criteria1]) values(" & Quotes(ReportID) & "," & Quotes(Criteria(RecCount)) & ")", , 128S)
            Next RecCount
        End If

        If Not IsNothing(Criteria2) Then
            ' An empty first element means no Criteria2 rows are written.
            If Criteria2(0) <> "" Then
                If Not HasData("Select [Criteria2] from [" & table & "tblCriteria2] where ReportID = " & Quotes(ReportID), GObj_DataHandler.DbName("TempScheduleInfo")) Then
                    For RecCount = 0 To Cnt2Max
                        ConnectionObject.Execute("Insert into [" & table & "tblCriteria2] ([ReportID],[Criteria2]) values(" & Quotes(ReportID) & "," & Quotes(Criteria2(RecCount)) & ")", , 128S)
                    Next RecCount
                End If
            End If
        End If

        If Not IsNothing(CustomList) Then
            If CustomList(0) <> "" Then
                ConnectionObject.Execute("Delete from [" & table & "tbltCustomList] where ReportID = " & Quotes(ReportID), , 128S)
                For RecCount = 0 To UBound(CustomList)
                    ' Each entry is "text|tag", split at the first pipe; "Users|G1" gives NodeText
                    ' "Users" and NodeTag "G1". The old list for the report is replaced as a
                    ' whole.
                    PosPipe = InStr(CustomList(RecCount), "|")
                    TextMain = Mid(CustomList(RecCount), 1, PosPipe - 1)
                    TagMain = Mid(CustomList(RecCount), PosPipe + 1)
                    ConnectionObject.Execute("Insert into [" & table & "tbltCustomList] ([ReportID],[NodeText],[NodeTag]) values(" & Quotes(ReportID) & "," & Quotes(TextMain) & "," & Quotes(TagMain) & " )", , 128S)
                Next RecCount
            End If
        End If

        AuditCriteria.ReportName = ReportID
        AuditCriteria.CriteriaDesc = CriteriaDesc

        ' Remove raises when the key is absent, and the error is cleared. The result is one cache
        ' entry per ReportID holding the latest description.
        Err.Clear()
        _criteriaDescriptions.Remove(ReportID)
        Err.Clear()
        _criteriaDescriptions.Add(AuditCriteria, ReportID)
        'UPGRADE_NOTE: Object AuditCriteria may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        AuditCriteria = Nothing
    End Sub

    ''' <summary>
    ''' With KeepParentText True, NodeText and ParentText stay empty for every child. Otherwise both
    ''' take the child's own Text.
    ''' </summary>
End Class
End Namespace
