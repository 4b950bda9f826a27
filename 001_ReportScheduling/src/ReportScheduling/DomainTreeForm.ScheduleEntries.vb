' Saves the servers or domains picked in a report's host tree as schedule rows, checks whether any
' server node is checked, and fills the enterprise tree the first time the form is activated. The
' two save routines open one database connection for the whole save. For each tab node they delete
' that tab's old tblSchedules rows, then insert fresh rows from an empty recordset, and their
' Finally blocks close whatever is still open. OnFormActivate sets _isShareMode from the report
' settings, and HasCheckedServer reads that field, so its answer depends on activation having run.
' Both save routines and the activation code work through the shared gobjReportInfo and the global
' backend setting.
Imports VB = Microsoft.VisualBasic

Namespace ReportScheduling
    Partial Friend Class DomainTreeForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' For each child of p_Node, whose Name is the STab key, deletes that tab's tblSchedules
        ''' rows and inserts one row per node of objTreeView. Backend values other than MDB and
        ''' SQL leave the connection unopened, so nothing is saved.
        ''' </summary>
        Private Sub SaveScheduleEntries(ByRef p_Node As Object, ByRef objTreeView As Object, ByRef p_SaveHostInputOption As Boolean, ByRef p_HostInputOption As ReportConstants.HostInputOption2, Optional ByVal p_sportSpeed As String = "", Optional ByVal p_TabType As ReportConstants.HostListType = ReportConstants.HostListType.spTypeUnknown)

            '-----------------------------------------------------------------------------------------------------------------------------------
            '*** ANALYSIS
            Dim bTrustSelectable As Boolean
            Dim bLoadWithDomains As Boolean
            Dim bConnected As Boolean
            Dim wloop As Short
            Dim mloop As Short
            Dim rsSelSer As Object = Nothing
            Dim conSelSer As Object = Nothing
            bConnected = False
            Dim rs1 As Boolean = False
            Dim strVal As String, strDomainName As String
            Dim mTbl As String = String.Empty

            ' Worked out once before the loop, from tvwApplyToReports rather than from either
            ' parameter; only a tab named "Domains-Trust" uses it.
            bTrustSelectable = CheckDomainTrustNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport)
            '-----------------------------------------------------------------------------------------------------------------------------------
            '*** OPEN CONNECTION WITH DATABASE
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ' The MDB path creates the ADODB connection object itself before opening it; the
                ' SQL branch below passes conSelSer while it is still Nothing.
                conSelSer = VB.CreateObject("ADODB.Connection")
                bConnected = DatabaseHelper.OpenConnection(conSelSer, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                bConnected = DatabaseHelper.OpenDBConnectionEx(conSelSer, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                ' mTbl stays empty for backend MDB, so there the table name is plain tblSchedules.
                mTbl = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If
            '-----------------------------------------------------------------------------------------------------------------------------------
            '*** SAVE SELECTED SERVERS FOR EACH NODE
            If bConnected = True Then
                ' The Try is entered only after a successful connect, so the Finally never tries
                ' to close a connection that failed to open.
                Try

                ' Each child of p_Node is one tab, and its Name becomes the STab key for every row
                ' written in this pass.
                For wloop = 0 To (p_Node.Nodes.Count - 1)
                    strVal = p_Node.Nodes(wloop).Name
                    bLoadWithDomains = True
                    ' A "Domains-Trust" tab is written only when trust nodes are selectable; every
                    ' other tab is always written.
                    If strVal = "Domains-Trust" Then
                        bLoadWithDomains = bTrustSelectable
                    End If

                    If bLoadWithDomains = True Then
                        ' Deleting before inserting means a second save replaces the tab's rows
                        ' instead of duplicating them.
                        conSelSer.Execute("Delete from [" + mTbl + "tblSchedules] where [STab] = " + DatabaseHelper.Quotes(strVal), , adExecuteNoRecords)
                    End If
                    ' Runs for every tab, including a trust tab that is skipped, so the host input
                    ' option is stored even when no schedule rows change.
                    DatabaseHelper.SaveReportHostInputOption(strVal, , True, p_HostInputOption, p_sportSpeed, p_TabType)

                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        rsSelSer = VB.CreateObject("ADODB.Recordset")
                        ' The "1=2" filter returns no rows, leaving an empty recordset that
                        ' supplies the column layout for AddNew. The MDB query can use the bare
                        ' table name because mTbl is empty there.
                        rs1 = DatabaseHelper.OpenRecordSet(rsSelSer, "Select * from tblSchedules where 1=2", conSelSer, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic)
                    ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        rs1 = NTFSAuditorCommon.mGlob.OpenRecordsetEx(conSelSer, rsSelSer, "Select * from [" + mTbl + "tblSchedules] where 1=2")
                    End If

                    If rs1 = True Then
                        For mloop = 0 To (objTreeView.Nodes.Count - 1)
                            'If the node is at the root, take its text; otherwise take the domain part of its name
                            If InStr(objTreeView.Nodes(mloop).Name, "\") = 0 Then
                                strDomainName = objTreeView.Nodes(mloop).Text
                            Else
                                ' Skips the first character and stops before the backslash, e.g.
                                ' "XCORP\srv01" has its backslash at 6, so Mid(name, 2, 4) gives
                                ' "CORP".
                                strDomainName = Mid(objTreeView.Nodes(mloop).Name, 2, InStr(objTreeView.Nodes(mloop).Name, "\") - 2)
                            End If

                            ' Empty names and the "No Servers/Workstations found" placeholder,
                            ' matched without regard to case, are never saved. For a skipped trust
                            ' tab, bLoadWithDomains is False, so the recordset opens and closes
                            ' with no rows added and the old rows stay.
                            If bLoadWithDomains = True AndAlso ((Not DatabaseHelper.ISEmpty(strDomainName)) And (strDomainName.ToLower() <> "No Servers/Workstations found".ToLower())) Then

                                rsSelSer.AddNew()

                                If p_SaveHostInputOption = True Then
                                    rsSelSer("Src Name") = strDomainName
                                    ' RLevel is the tab key up to its first hyphen, e.g.
                                    ' "Domains-Trust" gives "Domains".
                                    rsSelSer("RLevel") = Mid(strVal, 1, InStr(strVal, "-") - 1)
                                    rsSelSer("STab") = strVal
                                    rsSelSer("Host Input Option") = p_HostInputOption
                                Else
                                    ' Without a host input option the row is marked as a plain
                                    ' report selection, and the Option column is filled in place
                                    ' of Host Input Option.
                                    rsSelSer("Src Name") = strDomainName
                                    rsSelSer("RLevel") = "Reports"
                                    rsSelSer("STab") = strVal
                                    rsSelSer("Option") = "Selected"
                                End If
                                rsSelSer.Update()
                            End If
                        Next

                        ' Each tab's recordset is closed before the next tab opens a new one.
                        ' Resetting rs1 tells the Finally block there is nothing left to close.
                        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                            DatabaseHelper.CloseRecordset(rsSelSer, True)
                        Else
                            DatabaseHelper.CloseRecordsetEx(rsSelSer)
                        End If
                        rs1 = False
                    End If

                Next

                Finally
                ' rs1 is still True here only if an exception came after a recordset opened and
                ' before its normal close.
                If rs1 = True Then
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        DatabaseHelper.CloseRecordset(rsSelSer, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(rsSelSer)
                    End If
                End If

                ' The connection is closed with the helper matching the backend it was opened
                ' with, on success and on error alike.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    DatabaseHelper.CloseConnection(conSelSer)
                Else
                    DatabaseHelper.CloseDBConnectionEx(conSelSer)
                End If
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Same flow as SaveScheduleEntries, but each tab's rows are deleted and written with no
        ''' trust check. Src Name holds the node's full Name instead of an extracted domain.
        ''' </summary>
        Private Sub SaveScheduleEntriesLegacy(ByRef p_Node As Object, ByRef objTreeView As Object, ByRef p_SaveHostInputOption As Boolean, ByRef p_HostInputOption As ReportConstants.HostInputOption2, Optional ByVal p_sportSpeed As String = "", Optional ByVal p_TabType As ReportConstants.HostListType = ReportConstants.HostListType.spTypeUnknown)

            Dim bLoadWithDomains As Boolean
            Dim wloop As Short
            Dim mloop As Short
            Dim conSelSer As Object = Nothing
            Dim rsSelSer As Object = Nothing
            bLoadWithDomains = False
            Dim rs1 As Boolean = False
            Dim strNodeName As String, strVal As String
            Dim mTbl As String = String.Empty

            '-----------------------------------------------------------------------------------------------------------------------------------
            '*** OPEN CONNECTION WITH DATABASE
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                conSelSer = VB.CreateObject("ADODB.Connection")
                ' Here bLoadWithDomains only records whether the connection opened; it gates the
                ' whole save.
                bLoadWithDomains = DatabaseHelper.OpenConnection(conSelSer, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                bLoadWithDomains = DatabaseHelper.OpenDBConnectionEx(conSelSer, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                mTbl = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            '-----------------------------------------------------------------------------------------------------------------------------------
            '*** SELECT SERVER FROM DATABASE
            If bLoadWithDomains = True Then
                Dim strValAfterSlash As String
                Try

                For wloop = 0 To (p_Node.Nodes.Count - 1)
                    strVal = p_Node.Nodes(wloop).Name
                    ' The delete runs for every child tab unconditionally, so every tab listed
                    ' under p_Node is cleared before it is refilled.
                    conSelSer.Execute("Delete from [" + mTbl + "tblSchedules] where [STab] = " + DatabaseHelper.Quotes(strVal), , adExecuteNoRecords)
                    DatabaseHelper.SaveReportHostInputOption(strVal, , True, p_HostInputOption, p_sportSpeed, p_TabType)

                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        rsSelSer = VB.CreateObject("ADODB.Recordset")
                        rs1 = DatabaseHelper.OpenRecordSet(rsSelSer, "Select * from tblSchedules where 1=2", conSelSer, DatabaseHelper.CursorType.adOpenForwardOnly, DatabaseHelper.LockType.adLockOptimistic)
                    ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        rs1 = NTFSAuditorCommon.mGlob.OpenRecordsetEx(conSelSer, rsSelSer, "Select * from [" + mTbl + "tblSchedules] where 1=2")
                    End If

                    If rs1 = True Then
                        For mloop = 0 To (objTreeView.Nodes.Count - 1)
                            strValAfterSlash = Nothing
                            strNodeName = objTreeView.Nodes(mloop).Name

                            '-----------------------------------------------------------------------------------------------------------------------------------
                            '*** GET NAME AFTER SLASH
                            strValAfterSlash = Mid(strNodeName, InStr(strNodeName, "\") + 1)

                            ' The filter tests the full node name, so a node whose Name is empty
                            ' is skipped even if its text is not.
                            If (Not DatabaseHelper.ISEmpty(strNodeName)) And (strNodeName.ToLower() <> "No Servers/Workstations found".ToLower()) Then

                                rsSelSer.AddNew()

                                If p_SaveHostInputOption = True Then
                                    ' The whole node name, backslash part included, is stored as
                                    ' Src Name.
                                    rsSelSer("Src Name") = strNodeName
                                    rsSelSer("RLevel") = Mid(strVal, 1, InStr(strVal, "-") - 1)
                                    rsSelSer("STab") = strVal
                                    rsSelSer("Host Input Option") = p_HostInputOption
                                Else
                                    rsSelSer("Src Name") = strNodeName
                                    rsSelSer("RLevel") = "Reports"
                                    rsSelSer("STab") = strVal
                                    rsSelSer("Option") = "Selected"
                                End If
                                rsSelSer.Update()
                            End If

                        Next

                        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                            DatabaseHelper.CloseRecordset(rsSelSer, True)
                        Else
                            DatabaseHelper.CloseRecordsetEx(rsSelSer)
                        End If
                        rs1 = False
                    End If
                Next

                Finally
                If rs1 = True Then
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        DatabaseHelper.CloseRecordset(rsSelSer, True)
                    Else
                        DatabaseHelper.CloseRecordsetEx(rsSelSer)
                    End If
                End If

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    DatabaseHelper.CloseConnection(conSelSer)
                Else
                    DatabaseHelper.CloseDBConnectionEx(conSelSer)
                End If
                End Try
            End If
        End Sub


        ''' <summary>
        ''' In share mode the answer is True as soon as any node, at any depth, is checked and
        ''' tagged as a server kind. Otherwise it depends only on the count kept in
        ''' _checkedNodeCount.
        ''' </summary>
        Private Function HasCheckedServer() As Boolean
            Dim bRet As Boolean
            Dim tNode As TreeNode
            Dim tmpTag As String
            If _isShareMode Then

                For Each tNode In tvwEnterprise.Nodes
                    tmpTag = CStr(tNode.Tag)

                    ' A node counts only if it carries the "checked1" image and one of the three
                    ' server tags, or a tag with the fixed prefix shown.
                    If tNode.ImageKey = "checked1" AndAlso (tNode.Tag = "server" Or tNode.Tag = "scanserver" Or tNode.Tag = "rootscan" Or tmpTag.StartsWith("*$^&@")) Then
                        bRet = True
                        Exit For
                    Else
                        ' Recursion starts at the root node itself, so the root is tested again
                        ' before its children are walked.
                        HasCheckedServerNode(tNode, bRet)

                        If bRet = True Then
                            Exit For
                        End If
                    End If
                Next

            Else
                ' Outside share mode exactly one checked node is required; zero or several gives
                ' False.
                If _checkedNodeCount = 1 Then
                    bRet = True
                End If
            End If
            HasCheckedServer = bRet
        End Function

        ''' <summary>
        ''' Depth-first search that stops early: once bRet is True, no further sibling is visited at
        ''' any level of the recursion.
        ''' </summary>
        Private Sub HasCheckedServerNode(ByVal pNode As TreeNode, ByRef bRet As Boolean)
            Dim tNode As TreeNode
            Dim tmpTag As String = CStr(pNode.Tag)
            If pNode.ImageKey = "checked1" AndAlso (pNode.Tag = "server" Or pNode.Tag = "scanserver" Or pNode.Tag = "rootscan" Or tmpTag.StartsWith("*$^&@")) Then
                bRet = True
            Else
                For Each tNode In pNode.Nodes
                    HasCheckedServerNode(tNode, bRet)
                    If bRet = True Then
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Activated fires on every activation, but the loading body runs only on the first, when
        ''' _isLoaded is still False.
        ''' </summary>
        Private Sub OnFormActivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

            On Error GoTo ErrHandler
            '----" PUT EVERYTHING INSIDE FORM ACTIVATION IN STATUS BAR WORKING CODE. AS NOW ALL BASE INFO IS IN DATABASE, NO NEED OF PROGRESS BAR
            If (_isLoaded = False) Then
                ' The flag is set before any loading, so an error later in the load is logged once
                ' and the load is not retried on the next activation.
                _isLoaded = True

                Me.Refresh()
                My.Forms.MainForm.msg.Text = "Loading available domains..."

                _allowDomainSelection = gobjReportInfo.AllowDomainSelection
                ' A MaximumServerSelection of -1 switches on share mode, which HasCheckedServer
                ' uses later to pick its rule.
                _isShareMode = (gobjReportInfo.MaximumServerSelection = -1)

                ' With domain selection allowed the tree is filled with "unchecked" images and OK
                ' becomes the default button; otherwise nodes use "computers" images and OK is not
                ' the default.
                If gobjReportInfo.AllowDomainSelection = True Then
                    Call DatabaseHelper.FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False, True)
                    Call DatabaseHelper.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    Microsoft.VisualBasic.Compatibility.VB6.Support.SetDefault(cmdOK, True)
                Else
                    Call DatabaseHelper.FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, True, "computers", False, True)
                    Call DatabaseHelper.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                    Microsoft.VisualBasic.Compatibility.VB6.Support.SetDefault(cmdOK, False)
                End If

                ' Both modes keep the selection shown when the tree loses focus.
                If Not _isShareMode Then
                    tvwEnterprise.HideSelection = False
                Else
                    tvwEnterprise.HideSelection = False
                End If


                '----" FORM LOADED MESSAGE
                My.Forms.MainForm.msg.Text = ""

                Dim strReportNameAfterSlash As String

                If gobjReportInfo.IsSearchReport = False Then    'Only for standard
                    ' Takes the report name after its first "|", e.g. "Standard|Users" gives
                    ' "Users". With no "|", InStr returns 0 and Mid(name, 1) keeps the whole name.
                    strReportNameAfterSlash = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
                Else
                    strReportNameAfterSlash = gobjReportInfo.TempReportName
                End If

                ' The saved profiles are loaded into the combo before the scan-profile branch
                ' below selects one of them.
                DatabaseHelper.LoadSavedProfiles(cboScanProfiles)

                ' Restores earlier choices by input source. Network input re-marks tree nodes by
                ' report kind, scan-profile input selects the profile, and any other value leaves
                ' the tree as it was filled.
                If _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromNetwork Then

                    If gobjReportInfo.IsDomainReport = True Then
                        My.Forms.MainForm.msg.Text = "Loading selected domains..."
                        ApplyScheduleChecks(tvwEnterprise, strReportNameAfterSlash, gobjReportInfo.IsStandardReport)


                    ElseIf (gobjReportInfo.IsSearchReport = True) Then
                        My.Forms.MainForm.msg.Text = "Loading selected servers..."

                        LoadHostNodes(tvwEnterprise, gobjReportInfo.TempReportName)

                    Else
                        My.Forms.MainForm.msg.Text = "Loading selected servers..."

                        ' Permissions reports skip restoring host checks, so their tree keeps the
                        ' state it was filled with.
                        If Not gobjReportInfo.IsPermissionsReport Then
                            ToggleScheduleHostChecks(tvwEnterprise, strReportNameAfterSlash, gobjReportInfo.IsStandardReport)
                        End If

                    End If

                ElseIf _hostInputOption = ReportConstants.HostInputOption2.HostInputOptionFromScanProfile Then


                    DatabaseHelper.LoadSelectedScanProfile(_hostInputSource, cboScanProfiles)

                End If


                My.Forms.MainForm.msg.Text = ""

                ' Scrolls to the first root only when the tree holds more than one root node.
                If tvwEnterprise.Nodes.Count > 1 Then
                    tvwEnterprise.Nodes(0).EnsureVisible()
                End If

            End If
' Both the normal path and the error handler reach this point, so the window-update call with 0
' and the cursor reset run whatever happened.
L0:
            DatabaseHelper.LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
ErrHandler:
            ' Any error in the load is written to the log, and Resume L0 carries on with the
            ' cleanup instead of leaving the handler active.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterpriseWithShare", "Form_Activate")
            Resume L0
        End Sub

    End Class
End Namespace
