' Builds and runs a report collection from the form's tree selections: it picks either one typed
' server, the checked domains and servers, or every listed domain as the collection scope. The
' scope is saved with SaveReportEntries, and RunCollectReport is then called either once or once
' per checked account. The result is loaded into the grid. The fields _accountCount and
' _selectedDomainCount are shared with RunCollectReport, which uses them to decide which arrays it
' passes on, so they must be set before each call.
Imports VB = Microsoft.VisualBasic
Imports NTFSAuditorManager

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

    Public Sub GetTreeElements()
        ' Errors are ignored so that execution always reaches the cursor reset and the
        ' LockWindowUpdate(0) call at the end.
        On Error Resume Next
        Dim objReport As Object
        Dim strDomains(0) As String
        Dim strAccounts() As String
        Dim strDummy As Object : strDummy = Nothing
        Dim strSID As String
        Dim i As Short
        Dim j As Short
        Dim nReportNo As Short
        Dim domainNode As TreeNode
        Dim serverNode As TreeNode
        Dim Ret As Boolean
        Dim InpNodes As Object : InpNodes = Nothing
        Dim strDomain As String
        Dim strServer As String
        Refresh()
        Cursor.Current = Cursors.WaitCursor
        ' This stops the window from repainting until the matching LockWindowUpdate(0) at the end
        ' of the method.
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
        'Report Server Node
        If optDomServers2.Checked = True Then
            ' The counts record how many slots are filled; each ReDim makes one extra element, so
            ' a count of 1 gives two elements with only index 0 used.
            _accountCount = 1
            _selectedDomainCount = 0
            ' For example, "  srv01\ " is trimmed, its backslashes are removed and it becomes
            ' "\\srv01".
            strServer = "\\" & Replace(Trim(txtServerName.Text), "\", "")
            ReDim InpNodes(_accountCount)
            ReDim strDummy(_selectedDomainCount)
            InpNodes(_accountCount - 1) = strServer
            ' Rows with a null TaskName are deleted before the new entries are saved.
            Call DatabaseHelper.Zap("tblReportConfig", StartupHelpers.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
            ' A node named "Report250" gives 250, so the flag passed on is True; "Report300" gives
            ' False.
            nReportNo = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
            SaveReportEntries(tvwInput.SelectedNode.Name, nReportNo < 300, InpNodes)
        ElseIf optDomServers1.Checked = True Then
            _selectedDomainCount = 0
            _accountCount = 0
            ReDim InpNodes(_accountCount)
            ReDim strDummy(_selectedDomainCount)
            domainNode = tvwDomServers.Nodes(0)
            j = 0
            i = 0
            Do While Not domainNode Is Nothing
                serverNode = domainNode.FirstNode
                ' A checked domain adds only its name, and its servers are skipped; otherwise each
                ' checked server is added as "\\name". This branch saves no entries.
                If domainNode.ImageKey = "checked" Then
                    _selectedDomainCount = _selectedDomainCount + 1
                    ReDim Preserve strDummy(_selectedDomainCount)
                    strDummy(_selectedDomainCount - 1) = domainNode.Text : i = i + 1
                Else
                    Do While Not serverNode Is Nothing
                        If serverNode.ImageKey = "checked" Then
                            _accountCount = _accountCount + 1
                            ReDim Preserve InpNodes(_accountCount)
                            InpNodes(_accountCount - 1) = "\\" & serverNode.Text : j = j + 1
                        End If
                        serverNode = serverNode.NextNode
                    Loop
                End If
                domainNode = domainNode.NextNode
            Loop
        Else 'Report Domain/WorkGroup Node
            _accountCount = 0
            _selectedDomainCount = 0
            domainNode = tvwDomServers.Nodes(0)
            Do While Not domainNode Is Nothing
                ' Every top-level domain node is added, whether or not it is checked.
                _selectedDomainCount = _selectedDomainCount + 1
                ReDim Preserve strDummy(_selectedDomainCount)
                strDummy(_selectedDomainCount - 1) = domainNode.Text
                domainNode = domainNode.NextNode
            Loop
            Call DatabaseHelper.Zap("tblReportConfig", StartupHelpers.GObj_DataHandler.DbName("Reports"), "TaskName is null")
            nReportNo = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
            If _selectedDomainCount > 0 Then SaveReportEntries(tvwInput.SelectedNode.Name, nReportNo < 300, strDummy)
        End If
        objReport = New NTFSAuditorManager.Reports()

        objReport.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name
        ' When criteria are required, a separate collection runs for each checked account;
        ' otherwise one collection runs for the whole scope built above.
        Ret = objReport.IsCriteriaRequiredToCollect(tvwInput.SelectedNode.Name)
        If Ret = True Then
            i = 0
            For j = 0 To tvwAccounts.Nodes.Count - 1
                strDomain = ""
                If tvwAccounts.Nodes(j).Checked = True Then
                    ReDim strAccounts(1)
                    strAccounts(0) = ""
                    strSID = tvwAccounts.Nodes(j).Tag
                    If strSID = "" Then
                        strDomain = tvwAccounts.Nodes(j).Text
                    Else
                        strDomain = Mid(tvwAccounts.Nodes(j).Text, InStr(tvwAccounts.Nodes(j).Text, "\") + 1)
                    End If
                    strAccounts(0) = IIf(strSID = "", ".." & strDomain, strSID & strDomain)

                    ' A Tag starting with "D" resets the scope to that domain's controller, or to
                    ' the domain name if no controller is returned. A Tag starting with "S" uses
                    ' the server before the backslash. Any other Tag keeps the counts and arrays
                    ' from the previous pass.
                    If VB.Left(strSID, CInt("1")) = "D" Then
                        _selectedDomainCount = 0
                        _accountCount = 0
                        strDomains(0) = Mid(tvwAccounts.Nodes(j).Text, 1, InStr(tvwAccounts.Nodes(j).Text, "\") - 1)
                        strDomains(0) = GetDomainController(strDomains(0))
                        ' A non-empty trimmed name has a nonzero length, which is treated as True.
                        If Len(Trim(strDomains(0))) Then
                            _accountCount = 1 : ReDim InpNodes(0)
                            InpNodes(0) = "\\" & strDomains(0)
                            SaveReportEntries(tvwInput.SelectedNode.Name, False, InpNodes)
                        Else
                            _selectedDomainCount = 1 : _accountCount = 0 : ReDim strDummy(_selectedDomainCount)
                            strDummy(0) = Mid(tvwAccounts.Nodes(j).Text, 1, InStr(tvwAccounts.Nodes(j).Text, "\") - 1)
                            SaveReportEntries(tvwInput.SelectedNode.Name, False, strDummy)
                        End If
                    ElseIf VB.Left(strSID, CInt("1")) = "S" Then
                        _selectedDomainCount = 0
                        _accountCount = 1
                        ReDim InpNodes(0)
                        InpNodes(0) = "\\" & Mid(tvwAccounts.Nodes(j).Text, 1, InStr(tvwAccounts.Nodes(j).Text, "\") - 1)
                        SaveReportEntries(tvwInput.SelectedNode.Name, False, InpNodes)
                    End If

                    i = i + 1
                    ' strAccounts(0) is never empty here, because it always has the ".." prefix or
                    ' a Tag prefix.
                    If strAccounts(0) <> "" Then RunCollectReport(True, strDummy, InpNodes, strAccounts)
                End If
            Next j
        Else
            RunCollectReport(False, strDummy, InpNodes)
        End If

        ' The grid is filled from the query on the report object, and that query and the database
        ' name are stored for the report viewer.
        StartupHelpers.gblnSortColumn2 = objReport.MergeColumn2()
        DatabaseHelper.FillDGrid(StartupHelpers.GObj_DataHandler.GGrid, objReport.Query, StartupHelpers.GObj_DataHandler.DbName("Reports"), objReport.GetGridHeader, StartupHelpers.gblnSortColumn2, True)
        ReportViewerSQLQuery = objReport.Query
        ReportDBName = StartupHelpers.GObj_DataHandler.DbName("Reports")
        objReport = Nothing

        Cursor.Current = Cursors.Default
        Array.Clear(InpNodes, 0, InpNodes.Length)
        Array.Clear(strDummy, 0, strDummy.Length)
        DatabaseHelper.LockWindowUpdate(0)
    End Sub

    ''' <summary>
    ''' This picks which Collect overload to call from the two counts: both domains and servers,
    ''' only domains, or only servers, with the accounts added when ChkAccounts is True. When both
    ''' counts are zero, nothing is collected.
    ''' </summary>
    Private Sub RunCollectReport(ByRef ChkAccounts As Boolean, ByRef strDomains As Object, ByRef InpNodes As Object, Optional ByRef strAccounts As Object = Nothing)
        Dim objReport As Object
        objReport = New NTFSAuditorManager.Reports()

        objReport.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name
        If (_accountCount > 0) And (_selectedDomainCount > 0) Then
            If ChkAccounts = False Then
                objReport.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectSubFolders, strDomains, InpNodes)
            Else
                objReport.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectSubFolders, strDomains, InpNodes, strAccounts)
            End If
        ElseIf _selectedDomainCount > 0 Then
            If ChkAccounts = False Then
                objReport.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectSubFolders, strDomains)
            Else
                ' The empty argument leaves out the server list, so the accounts go into the
                ' following position.
                objReport.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectSubFolders, strDomains, , strAccounts)
            End If
        ElseIf _accountCount > 0 Then
            If ChkAccounts = False Then
                objReport.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectSubFolders, , InpNodes)
            Else
                objReport.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectSubFolders, , InpNodes, strAccounts)
            End If
        End If
        objReport = Nothing
    End Sub
End Class
End Namespace
