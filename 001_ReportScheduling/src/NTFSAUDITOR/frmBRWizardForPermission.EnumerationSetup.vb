' Drives a multi-step wizard for folder-permission reports. ToggleFrames_12_5_2010 reads a number
' from the selected report key, shows the frame for _currentStep, and fills the account and share
' lists from the enumerator database. It enumerates servers first when NeedsEnumeration finds one
' with no status row. When the cancel button reads "&Finish", the next call takes the save path
' instead: SaveSharedFolderList writes the folder rows, the report options are stored, and
' AcceptSharedFolderSelection copies the folder list onto _selectedReport and closes the form.
' Report numbers 201-299 are handled. Numbers above 220 add server and account steps before share
' selection, while 201-220 go straight to shares at step 3.
#Region " Option Statements "

Option Explicit On

#End Region

#Region " Imports Statements "

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.Compatibility

Imports ReportScheduling
Imports NTFSAuditorCommon

#End Region

Namespace NTFSAUDITOR
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

#Region " Variable Declarations "
#End Region

#Region " Controls "
#End Region

    ''' <summary>
    ''' Each call rebuilds the wizard's visible state from _currentStep, _initialStep,
    ''' _isInitialLoad and the cancel button's caption, so callers change _currentStep before
    ''' calling it again.
    ''' </summary>
    Public Sub ToggleFrames_12_5_2010()
        Dim intAccessRightOption As Short
        Dim intDialogResult As Short
        Dim strDomainName As String = ""
        Dim strControlsWithCheckState As String = ""

        Try
            UpdateStepBanner()

            ' ReportKey is expected to be "Report" followed by a number, e.g. "Report225" gives
            ' 225. An empty key leaves the value at 0. A non-numeric key makes CShort throw here,
            ' and the Catch then logs the error and the wizard does not change.
            If _selectedReport.ReportKey <> "" Then
                intAccessRightOption = CShort(VB.Replace(_selectedReport.ReportKey, "Report", ""))
            End If

            ' Asks about memory only on the Finish pass of a file-type report in range 201-299,
            ' and only while hiding identical permissions is still enabled but unchecked. No
            ' leaves the wizard untouched. Yes clears _hideIdenticalEnabled so the question is not
            ' asked again.
            If intAccessRightOption > 200 And intAccessRightOption < 300 Then

                If Me.cmdCancel.Text = "&Finish" AndAlso Me._currentObjectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles AndAlso _hideIdenticalEnabled AndAlso Me.chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then
                    intDialogResult = CShort(MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbNewLine & vbNewLine & "Do you wish to proceed?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "NTFS Security Auditor"))

                    If intDialogResult = MsgBoxResult.No Then
                        Exit Sub
                    End If
                    _hideIdenticalEnabled = False
                End If
            End If

            ' Finish path: resets the step to _initialStep, disables the buttons and hides the
            ' folder and account frames while saving. Their previous visibility is restored
            ' afterwards.
            If Me.cmdCancel.Text = "&Finish" Then
                _currentStep = _initialStep
                ' Here an empty ReportKey makes CShort("") throw, so the Catch logs it and the
                ' buttons stay disabled.
                intAccessRightOption = CShort(VB.Replace(_selectedReport.ReportKey, "Report", ""))

                ' Paired with LockWindowUpdate(0) a few lines below, around the frame hiding.
                DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
                Me.cmdOK.Enabled = False
                Me.cmdClose.Enabled = False
                Me.cmdCancel.Enabled = False

                Dim blnFoldersVisible As Boolean = Me.frFolders.Visible
                Dim blnAccountsVisible As Boolean = Me.frSelectAccounts.Visible
                Me.frFolders.Visible = False
                Me.frSelectAccounts.Visible = False


                DatabaseHelper.LockWindowUpdate(0)

                intAccessRightOption = CShort(VB.Replace(_selectedReport.ReportKey, "Report", ""))

                If intAccessRightOption > 200 And intAccessRightOption < 300 Then
                    If intAccessRightOption > 220 Then
                        ' Accounts are saved only for reports above 220, and only when the "dc"
                        ' node has a first server. Its text keeps the part after the first
                        ' backslash, e.g. "CORP\DC1" gives "DC1", which is passed as the domain
                        ' name.
                        If Not Me.tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                            strDomainName = CStr(Me.tvwSelected.Nodes("dc").FirstNode.Text)
                            If VB.InStr(strDomainName, "\") Then
                                strDomainName = VB.Mid(strDomainName, VB.InStr(strDomainName, "\") + 1)
                            End If
                            DatabaseHelper.SaveAccountsList(Me.lvwSelectedAccounts, String.Empty, _selectedReport.ReportKey, strDomainName, StartupHelpers.GObj_DataHandler.DbName("Reports"), "")
                        End If

                    End If

                    ' Folders and report-level options are stored before
                    ' AcceptSharedFolderSelection, because that call may close the form.
                    SaveSharedFolderList(Me.lvwFolders, _selectedReport.ReportKey, _selectedItems, StartupHelpers.GObj_DataHandler.DbName("Reports"))
                    DatabaseHelper.SaveFolderPermBuiltinReportLevelOptions(StartupHelpers.GObj_DataHandler.DbName("Reports"), _selectedReport.ReportKey, Me.chkHideIdenticalPermissions.CheckState = CheckState.Checked, "", Me.chkIncludeMembership.CheckState = CheckState.Checked, Me.chkIncludeSID.CheckState = CheckState.Checked)

                    AcceptSharedFolderSelection(_selectedReport.ReportKey, Me.lvwFolders)
                End If

                ' AcceptSharedFolderSelection can call Close, so frames are restored only if the
                ' form was not disposed by it.
                If Not Me.IsDisposed Then
                    Me.frFolders.Visible = blnFoldersVisible
                    Me.frSelectAccounts.Visible = blnAccountsVisible
                End If
                Me.cmdOK.Enabled = True
                Me.cmdClose.Enabled = True
                _finishPending = False

                Exit Sub
            End If

            ' Re-read for the step branches below; an empty key leaves the number from the first
            ' read.
            If _selectedReport.ReportKey <> "" Then
                intAccessRightOption = CShort(VB.Replace(_selectedReport.ReportKey, "Report", ""))
            End If

            ' Step 1 shows only the report list and disables OK.
            If _currentStep = 1 Then
                Me.fraReportSelection.Visible = True
                Me.frUserListServerSelection.Visible = False
                Me.frSelectAccounts.Visible = False
                Me.frShareListServerSelection.Visible = False
                Me.frFolders.Visible = False
                Me.cmdOK.Enabled = False
            ElseIf _currentStep = 2 Then
                ' Server trees are filled when empty or on the first load, so a later revisit
                ' keeps what the user already built. The account-server tree is filled only for
                ' reports above 220.
                If intAccessRightOption > 200 And intAccessRightOption < 300 Then
                    If intAccessRightOption > 220 AndAlso (tvwUserListServers.Nodes.Count = 0 Or (tvwUserListServers.Nodes.Count <> 0 And _isInitialLoad)) Then
                        DatabaseHelper.FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
                    End If

                    If tvwSharedFolderListServers.Nodes.Count = 0 Or (tvwSharedFolderListServers.Nodes.Count <> 0 And _isInitialLoad) Then
                        DatabaseHelper.FillTreeWithDomains(tvwSharedFolderListServers, False, False, "computers", False)
                    End If

                    ' First-load setup: gets the object type for the report and defaults hiding
                    ' identical permissions to checked and enabled. It also sets the checkbox
                    ' label to folders or files, resets the selected-server tree and both account
                    ' lists, and checks all three account-type filters.
                    If _isInitialLoad Then
                        Me._currentObjectType = DatabaseHelper.GetPermReportObjectTypeForID(_selectedReport.ReportKey)
                        Me.chkHideIdenticalPermissions.CheckState = CheckState.Checked
                        Me._hideIdenticalEnabled = True


                        If Me._currentObjectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders Then
                            Me.chkHideIdenticalPermissions.Text = "&Do not display folders that have the same permissions as the parent folder"
                        ElseIf Me._currentObjectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then
                            Me.chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
                        End If

                        If _selectedItems Is Nothing Then _selectedItems = New Collection
                        PopulateServerTree(Me.tvwSelected)
                        ConfigureFolderListView(Me.lvwFolders)
                        Me.lvwAccountsList.Items.Clear()
                        Me.lvwSelectedAccounts.Items.Clear()
                        Me.chkUser.CheckState = CheckState.Checked
                        Me.chkLocalGroup.CheckState = CheckState.Checked
                        Me.chkGlobalGroup.CheckState = CheckState.Checked

                        strControlsWithCheckState = StartupHelpers.GObj_DataHandler.DbName("Enumerator")
                        ' Dir with the hidden, read-only and system mask returns an empty name
                        ' when the enumerator database file is missing, and CheckDb("Enumerator")
                        ' is then called to create it.
                        If VB.Len(Dir(strControlsWithCheckState, FileAttribute.Hidden + FileAttribute.ReadOnly + FileAttribute.System)) = 0 Then
                            'Fresh Creation
                            StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                        End If
                    End If
                End If

                If intAccessRightOption > 200 And intAccessRightOption < 300 Then
                    If intAccessRightOption > 220 Then
                        ' Finish/Next is enabled only when at least one server sits under the "dc"
                        ' node (above 220) or the "shares" node (201-220), matching the frame
                        ' shown.
                        Me.cmdCancel.Enabled = (Me.tvwSelected.Nodes("dc").GetNodeCount(False) > 0)
                        Me.frUserListServerSelection.Visible = True
                        Me.frShareListServerSelection.Visible = False
                    Else
                        Me.cmdCancel.Enabled = (Me.tvwSelected.Nodes("shares").GetNodeCount(False) > 0)
                        Me.frShareListServerSelection.Visible = True
                        Me.frUserListServerSelection.Visible = False
                    End If
                End If

                Me.frFolders.Visible = False
                Me.frSelectAccounts.Visible = False
                Me.fraReportSelection.Visible = False
                ' When input comes from the action pane, OK stays disabled on this step.
                If Me.IsInputFromActionPane Then
                    Me.cmdOK.Enabled = False
                Else
                    Me.cmdOK.Enabled = True
                End If
                ' On the initial step the cancel button becomes "&Finish", which sends the next
                ' call through the save path. Clearing _isInitialLoad stops the trees and lists
                ' from being reset again.
                If Me._currentStep = Me._initialStep Then
                    Me._isInitialLoad = False
                    Me.cmdCancel.Text = "&Finish"
                End If
            ElseIf _currentStep = 3 Then
                If _selectedReport.ReportKey <> "" Then
                    intAccessRightOption = CShort(VB.Replace(_selectedReport.ReportKey, "Report", ""))
                End If

                If _isInitialLoad Then
                    'User List Selection
                End If

                ' Step 3 lists accounts (above 220) or shares (201-220) for the chosen servers.
                If intAccessRightOption > 200 And intAccessRightOption < 300 Then
                    If intAccessRightOption > 220 Then
                        If Not Me.tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                            strDomainName = CStr(Me.tvwSelected.Nodes("dc").FirstNode.Text)
                            ' A name without a backslash loses its first character, so "CORP\DC1"
                            ' and "xDC1" both give "DC1"; the result feeds BuildAccountTypeFilter.
                            If VB.InStr(strDomainName, "\") Then
                                strDomainName = VB.Mid(strDomainName, VB.InStr(strDomainName, "\") + 1)
                            Else
                                strDomainName = VB.Mid(strDomainName, 2)
                            End If
                        End If

                        Cursor.Current = Cursors.WaitCursor
                        'Enumerate 'User and group' data from the Server
                        If NeedsEnumeration(Me.tvwSelected.Nodes("dc"), "Reports-Enumeration-UserGroups", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                            If Me.tvwSelected.Nodes("dc").FirstNode IsNot Nothing Then
                                PrepareUserGroupEnumeration()
                            End If
                        End If

                        ' Builds the account-type filter from the three checkboxes and refreshes
                        ' the selected-account buttons.
                        BuildAccountTypeFilter(Me.lvwAccountsList, strDomainName, StartupHelpers.GObj_DataHandler.DbName("Enumerator"))

                        Cursor.Current = Cursors.Default

                        ' Finish is allowed only once at least one account has been moved to the
                        ' selected list.
                        If Me.lvwSelectedAccounts.Items.Count > 0 Then
                            Me.cmdCancel.Enabled = True
                        Else
                            Me.cmdCancel.Enabled = False
                        End If

                    Else
                        Cursor.Current = Cursors.WaitCursor

                        ' Share branch: enumerates when any server under "shares" lacks a status
                        ' row, then lists the shares with the current selections from
                        ' _selectedItems and enables Finish only if a share is ticked.
                        If NeedsEnumeration(Me.tvwSelected.Nodes("shares"), "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                            EnumerateSharedFolders()
                        End If

                        LoadSharesFromDatabase(Me.lvwFolders, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), Me._selectedItems)
                        UpdateControlStates()

                        Me.cmdCancel.Enabled = DatabaseHelper.IsAnySharedFolderSelectedInListview(Me.lvwFolders)
                        Cursor.Current = Cursors.Default

                    End If
                End If

                'Reset and Retain the Control changes
                Me._isInitialLoad = False
                Me.frUserListServerSelection.Visible = False
                Me.frShareListServerSelection.Visible = False
                Me.fraReportSelection.Visible = False

                ' Frame choice by number: below 100 and 101-199 change no frame. 100 and anything
                ' from 200 up fall to the last branch, where above 220 shows accounts and the rest
                ' show folders.
                If intAccessRightOption < 100 Then
                ElseIf intAccessRightOption > 100 And intAccessRightOption < 200 Then
                Else
                    If intAccessRightOption > 220 Then
                        Me.frSelectAccounts.Visible = True
                        Me.frFolders.Visible = False
                    Else
                        Me.frFolders.Visible = True
                        Me.frSelectAccounts.Visible = False
                    End If
                End If

            ElseIf _currentStep = 4 Then
                'Share Selection from the available Server list
                Me.frUserListServerSelection.Visible = False
                ' Step 4 exists only for reports above 220. It shows the share-server frame, with
                ' Finish enabled when the "shares" node holds a server.
                Me.frSelectAccounts.Visible = False
                Me.frFolders.Visible = False
                Me.fraReportSelection.Visible = False

                If intAccessRightOption > 200 And intAccessRightOption < 300 Then
                    If intAccessRightOption > 220 Then
                        'Set the variable to display the list of the sharefolders

                        Me.cmdCancel.Enabled = (Me.tvwSelected.Nodes("shares").GetNodeCount(False) > 0)
                        Me.frShareListServerSelection.Visible = True
                    End If
                End If

            ElseIf _currentStep = 5 Then
                ' Step 5, again only above 220, repeats the share enumeration and listing of step
                ' 3's share branch, then shows only the folders frame.
                If intAccessRightOption > 200 And intAccessRightOption < 300 Then
                    If intAccessRightOption > 220 Then
                        Cursor.Current = Cursors.WaitCursor

                        If NeedsEnumeration(Me.tvwSelected.Nodes("shares"), "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                            EnumerateSharedFolders()
                        End If

                        LoadSharesFromDatabase(Me.lvwFolders, StartupHelpers.GObj_DataHandler.DbName("Enumerator"), Me._selectedItems)
                        UpdateControlStates()
                        Me.cmdCancel.Enabled = DatabaseHelper.IsAnySharedFolderSelectedInListview(Me.lvwFolders)
                        Cursor.Current = Cursors.Default

                        ' Reset and Retain the Control changes
                        Me.frUserListServerSelection.Visible = False
                        Me.frShareListServerSelection.Visible = False
                        Me.frSelectAccounts.Visible = False
                        Me.fraReportSelection.Visible = False
                        Me.frFolders.Visible = True
                    End If
                End If

            End If

            ' Any non-Finish pass that lands on the initial step relabels the cancel button, so
            ' the next call saves.
            If Me._currentStep = Me._initialStep Then
                Me.cmdCancel.Text = "&Finish"
            End If

        Catch ex As Exception
            ' Any failure, including a non-numeric report key, is logged by Err number and
            ' description, and the wizard keeps whatever state it had reached.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmBRWizardForPermission", "ToggleFrame_12_5_5_2010")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the report's rows in tblSharedFoldersList with one row per list item whose text is
    ''' a key in clsCol. On Error Resume Next lets a missing connection, recordset or key skip work
    ''' without raising.
    ''' </summary>
    Private Sub SaveSharedFolderList(ByRef Control As ListView, _
                                     ByRef ReportId As String, _
                                     ByRef clsCol As Collection, _
                                     ByRef DataBase As String)
        On Error Resume Next


        Dim intIndex As Short
        Dim m_rs As New Object
        Dim m_conn As Object = Nothing
        Dim objSharedFolderInfo As SharedFolderInfo
        Dim strServerName As String
        ' Existing rows for this ReportID are deleted first, so the table ends up holding only the
        ' current selection.
        NTFSAuditorCommon.mGlob.Zap("tblSharedFoldersList", DataBase, "[ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(ReportId))
        m_conn = CreateObject("ADODB.Connection")
        If NTFSAuditorCommon.mGlob.OpenConnection(m_conn, DataBase) Then
            m_rs = CreateObject("ADODB.Recordset")
            ' The "where 1=2" query returns no rows; the recordset is opened only to add new ones.
            If NTFSAuditorCommon.mGlob.OpenRecordSet(m_rs, "Select * from [tblSharedFoldersList] where 1=2", m_conn, _
                             NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then
                Dim lngValues As Integer

                lngValues = 0
                ' The Short index limits this loop to 32767 items; more would overflow CShort and,
                ' under Resume Next, skip the loop.
                For intIndex = CShort(lngValues) To CShort(Control.Items.Count - 1)
                    ' Clearing Err before the collection lookup lets the check below tell a
                    ' missing key from an earlier error; items not found in clsCol are not saved.
                    Err.Clear()
                    objSharedFolderInfo = DirectCast(clsCol(Control.Items(intIndex).Text), SharedFolderInfo)

                    If Err.Number = 0 Then
                        m_rs.AddNew()
                        ' Takes the server from a UNC path: for "\\SRV1\Data" the next backslash
                        ' from position 3 is at 7, so Mid(text, 3, 4) gives "SRV1".
                        strServerName = VB.Mid(Control.Items(intIndex).Text, 3, VB.InStr(3, Control.Items(intIndex).Text, "\") - 3)
                        Dim strDomainName As String = CStr(Control.Items(intIndex).Tag)
                        ' The list item's Tag holds the domain with a "*$^&@" marker, which is
                        ' stripped before saving.
                        strDomainName = strDomainName.Replace("*$^&@", "")
                        m_rs("ServerName") = strServerName
                        m_rs("Folder Path") = Control.Items(intIndex).Text

                        m_rs("Include subFolders") = objSharedFolderInfo.IncludeSubFolders
                        m_rs("Folder Level") = objSharedFolderInfo.SubFolderLevel
                        m_rs("ReportID") = ReportId
                        m_rs("DomainName") = strDomainName
                        m_rs.Update()
                    End If
                Next
                NTFSAuditorCommon.mGlob.CloseRecordset(m_rs, True)
            End If
            NTFSAuditorCommon.mGlob.CloseConnection(m_conn)
        End If
    End Sub

    ''' <summary>
    ''' Copies the folder texts from the list view onto _selectedReport, with the membership and SID
    ''' choices. It closes the form when at least one folder exists and otherwise asks for a
    ''' selection. Errors are logged and jump to Cleanup, which restores the cursor and calls
    ''' LockWindowUpdate(0).
    ''' </summary>
    Private Sub AcceptSharedFolderSelection(ByRef ReportKey As String, ByRef lvwAccountsList As ListView)
        On Error GoTo ErrGoToHandler
        Dim intCount As Short
        Dim strFolders() As Object = Nothing

        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor

        intCount = 0

        For intListCount As Integer = 0 To lvwAccountsList.Items.Count - 1
            intCount = intCount + 1
            ' ReDim Preserve to intCount keeps one spare slot: after n items the array has n+1
            ' elements and the last stays Nothing.
            ReDim Preserve strFolders(intCount)
            strFolders(intCount - 1) = lvwAccountsList.Items(intListCount).Text
        Next

        ' These two options are copied even when no folder is listed and the form stays open.
        Me._selectedReport.IncludeMembership = CBool(VB.IIf(Me.chkIncludeMembership.Checked, True, False))
        Me._selectedReport.IncludeSID = CBool(VB.IIf(Me.chkIncludeSID.Checked, True, False))
        If intCount > 0 Then
            Me._selectedReport.SharedFolderCounter = CStr(intCount)
            Me._selectedReport.GroupsRequired = False
            Me._selectedReport.SharedFolderList = strFolders
            Me._selectedReport.IsDialogCancelled = False
            DatabaseHelper.LockWindowUpdate(0)
            Me.Close()
        Else
            MessageBox.Show("Select atleast one shared Folder", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

Cleanup:
        If Not IsNothing(strFolders) Then
            strFolders = Nothing
        End If
        Cursor.Current = Cursors.Default
        DatabaseHelper.LockWindowUpdate(0)
        Exit Sub      'Premature EXIT to prevent the ERRORHANDLERS from executing

ErrGoToHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "frmARKBuiltinReport", "PrepareFolderPermissionsReport")
        Resume Cleanup
    End Sub

    ''' <summary>
    ''' Returns True as soon as one child server of Node has no matching row in the status table,
    ''' and False when every server has one or Node has no children.
    ''' </summary>
    Private Function NeedsEnumeration(ByRef Node As TreeNode, ByRef NodeKey As String, ByRef dbName As String) As Boolean
        Dim m_strsql As String = String.Empty
        Dim m_child As TreeNode
        Dim strSelectedNode As String
        Dim strShareFolder As String
        NeedsEnumeration = False

        ' Drops the text up to the first hyphen: "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares", which is matched against ReportName.
        strShareFolder = VB.Mid(NodeKey, VB.InStr(NodeKey, "-") + 1)

        If Node.GetNodeCount(False) > 0 Then
            m_child = Node.FirstNode
            While Not m_child Is Nothing
                ' Server text is trimmed the same way as in step 3: after the first backslash, or
                ' without its first character, and "\\" is prefixed to match the Src column.
                If VB.InStr(m_child.Text, "\") Then
                    strSelectedNode = VB.Mid(m_child.Text, VB.InStr(m_child.Text, "\") + 1)
                Else
                    strSelectedNode = VB.Mid(m_child.Text, 2)
                End If
                ' BackEndDatabase MDB reads tblStatus and SQL reads BRtblStatus. Any other
                ' value leaves the query empty.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    m_strsql = "Select * from tblStatus where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strSelectedNode) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strShareFolder)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    m_strsql = "Select * from [BRtblStatus] where [Src] = " & NTFSAuditorCommon.mGlob.Quotes("\\" & strSelectedNode) & "  And [ReportName] = " & NTFSAuditorCommon.mGlob.Quotes(strShareFolder)
                End If

                If Not DatabaseHelper.HasData(m_strsql, dbName) Then
                    NeedsEnumeration = True
                    Exit While
                End If
                m_child = m_child.NextNode
            End While
        End If
    End Function

    ''' <summary>
    ''' Points the shared data handler at the Reports resource and the user-group tab and creates an
    ''' enumerator bound to that handler. It collects the "dc" server names, then makes sure the
    ''' enumerator database exists: CheckDb for MDB, CheckSQLDBTables for SQL.
    ''' </summary>
    Private Sub PrepareUserGroupEnumeration()
        Dim intCount As Short
        Dim objEnumerator As NTFSAuditorManager.Enumerator
        Dim node1 As TreeNode
        Dim strServer As String
        Dim m_child As TreeNode
        Dim strServerName() As String = Nothing

        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objEnumerator = New NTFSAuditorManager.Enumerator
        objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        node1 = tvwSelected.Nodes("dc")
        If Not node1 Is Nothing Then
            If node1.GetNodeCount(False) > 0 Then
                ' The array is sized to the child count; with no children it stays Nothing, and
                ' the loop below does not run.
                ReDim strServerName(node1.GetNodeCount(False) - 1)
            End If
            intCount = 0
            'Get the server name from the control
            m_child = node1.FirstNode
            While Not m_child Is Nothing
                strServer = m_child.Text

                If InStr(strServer, "\") Then
                    strServer = VB.Mid(strServer, InStr(strServer, "\") + 1)
                End If
                strServerName(intCount) = strServer
                m_child = m_child.NextNode
                intCount = intCount + 1
            End While
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If

        objEnumerator = Nothing
        strServerName = Nothing
    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of quoted account types from the checked boxes. For example,
    ''' User plus the global-group box gives "'User','&lt;global-group text&gt;'" once the trailing
    ''' comma is cut. It then refreshes the selected-account buttons.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef lst As ListView, ByRef ServerName As String, ByRef strConnection As String)
        On Error Resume Next
        Dim strControlsWithCheckState As String = ""

        If Me.chkUser.CheckState = CheckState.Checked Then
            strControlsWithCheckState = strControlsWithCheckState & "'User',"
        End If
        If Me.chkGlobalGroup.CheckState = CheckState.Checked Then
            strControlsWithCheckState = strControlsWithCheckState & "'" & Me.chkGlobalGroup.Text & "',"
        End If
        If Me.chkLocalGroup.CheckState = CheckState.Checked Then
            strControlsWithCheckState = strControlsWithCheckState & "'" & Me.chkLocalGroup.Text & "',"
        End If

        ' The last character is removed only when something was added, so an empty list stays
        ' empty instead of failing on Len - 1.
        If Not DatabaseHelper.ISEmpty(strControlsWithCheckState) Then
            strControlsWithCheckState = VB.Left(strControlsWithCheckState, VB.Len(strControlsWithCheckState) - 1)
        End If

        UpdateSelectedAccountButtons()
    End Sub

    ''' <summary>
    ''' Looks up domain, user name and password data for each server in pFolders. It then makes sure
    ''' the enumerator database exists and passes the whole list to CollectFolderWithDictionary on
    ''' an enumerator bound to the shared data handler, whose tab is set to shares.
    ''' </summary>
    Private Sub CollectDomainCredentials(ByVal pFolders As List(Of String))
        Dim intLoop As Integer
        Dim strServerNames() As String = Nothing
        Dim strServer As String
        Dim objEnumerator As NTFSAuditorManager.Enumerator
        Dim m_SharedFolderList As List(Of String)
        Dim lstDomainUserNameandPassword As New List(Of DomainUserNameandPasswordInfo)
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnumerator = New NTFSAuditorManager.Enumerator
        objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        If pFolders IsNot Nothing Then
            If pFolders.Count > 0 Then
                ReDim strServerNames(pFolders.Count - 1)
            End If

            Dim objServerNameDomainUsernamePassword As DomainUserNameandPasswordInfo
            For intLoop = 0 To pFolders.Count - 1
                strServer = String.Empty
                m_SharedFolderList = New List(Of String)
                strServer = pFolders(intLoop).ToString
                objServerNameDomainUsernamePassword = New DomainUserNameandPasswordInfo()
                Dim strDomainName As String = String.Empty
                strDomainName = strServer
                Dim strUserName As String = String.Empty

                ' An entry such as "CORP\SRV1" yields server "SRV1", and the part before the
                ' backslash, "CORP", is passed as the user name. Without a backslash, the whole
                ' text is the server and the user name is empty.
                If InStr(strServer, "\") Then
                    strServer = VB.Mid(strServer, InStr(strServer, "\") + 1)
                End If
                strServerNames(intLoop) = strServer

                If VB.InStr(strDomainName, "\") Then
                    strUserName = VB.Mid(strDomainName, 1, VB.InStr(strDomainName, "\") - 1)
                End If
                objServerNameDomainUsernamePassword = DatabaseHelper.GetComputerDomainNameUserNamePasswordList(strServer, Me.Handle.ToInt32, strUserName)
                lstDomainUserNameandPassword.Add(objServerNameDomainUsernamePassword)
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' Runs only when pFolders is not Nothing; an empty list still reaches this call with
            ' no credentials.
            objEnumerator.CollectFolderWithDictionary(lstDomainUserNameandPassword, False)

        End If

        objEnumerator = Nothing
        strServerNames = Nothing
    End Sub

End Class
End Namespace
