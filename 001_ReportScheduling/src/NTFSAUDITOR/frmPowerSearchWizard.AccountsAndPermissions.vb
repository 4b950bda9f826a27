' The accounts-and-permissions part of the search wizard lives in this partial form class. It
' covers a permission tree whose check changes are passed to DatabaseHelper on key and mouse
' input, a list view of selected accounts filled from typed names, saved profiles or a database
' table, and ACE type checkboxes that are written out and restored by caption name.
' GetInputsFromUserListServerSelection builds the dictionary that EnumerateSecurityPrincipals
' consumes: key 0 holds one server or domain, and key 1 holds a profile name. The _isDomainMode
' flag links the key handler to the next node click. BasicPermissions, AdvancedPermissions and
' ACEOption are shared with the rest of the class. Most failures are written to the log with
' WriteToLog rather than rethrown.
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports ReportScheduling
Imports Pelvera.Office.Application.UI
Namespace NTFSAUDITOR
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does a depth-first search and stops at the first checked node. The ByRef flag is only ever
    ''' set to True, so the caller must pass False. For example, if the parent is unchecked and its
    ''' second child is checked, the loop exits after the second child and the third child is never
    ''' visited.
    ''' </summary>
    Private Sub HasCheckedNode(ByVal ParentNode As TreeNode, ByRef mblnNodeChecked As Boolean)
        Dim tNode As TreeNode
        If ParentNode.Checked = True Then
            mblnNodeChecked = True
            Exit Sub
        End If
        For Each tNode In ParentNode.Nodes
            HasCheckedNode(tNode, mblnNodeChecked)
            If mblnNodeChecked = True Then Exit For
        Next
    End Sub

    Private Sub HandleTreeViewAction(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvAdvancedPermissions.AfterCheck

    End Sub

    ' Toggles the check state of the selected node and its related nodes when a key is pressed
    Private Sub HandleTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles trvAdvancedPermissions.KeyDown

        Dim mKeyCode As Short = e.KeyCode
        Dim mk As System.Windows.Forms.TreeNode
        ' Integer division by &H10000 strips the key code and leaves only the modifier bits: Shift
        ' gives 1, Control gives 2, Alt gives 4, and Shift+Control gives 3.
        Dim ShiftState As Short = e.KeyData \ &H10000

        ' The flag is cleared on every key press. It stays True only when
        ' IgnoreKeyboardInputForNodeSelection returns True for this key. The next NodeMouseClick
        ' reads it, clears it and skips propagation once.
        _isDomainMode = False
        If trvAdvancedPermissions.SelectedNode IsNot Nothing Then
            ' Nodes whose image key is "Report" are never toggled or propagated from the keyboard.
            If Not trvAdvancedPermissions.SelectedNode.ImageKey = "Report" Then
                _isDomainMode = DatabaseHelper.IgnoreKeyboardInputForNodeSelection(mKeyCode)

                If Not _isDomainMode Then
                    mKeyCode = 0
                    mk = trvAdvancedPermissions.SelectedNode
                    ' The node is flipped before propagation so that DatabaseHelper sees the new
                    ' state. It is flipped back further down, so this handler leaves the selected
                    ' node's own check state as it was and changes only the related nodes.
                    mk.Checked = IIf(mk.Checked = True, False, True)
                    ' GetNodeCount(False) counts only direct children. A leaf updates only its
                    ' parent chain. A node with children pushes its state down and then, unless it
                    ' is a root, also updates upward.
                    If mk.GetNodeCount(False) = 0 Then
                        DatabaseHelper.SetParentNode(mk)
                    Else
                        DatabaseHelper.SetChildNodes(mk, (mk.Checked))
                        If mk.Parent Is Nothing = False Then
                            DatabaseHelper.SetParentNode(mk)
                        End If
                    End If
                    mk.Checked = IIf(mk.Checked = True, False, True)
                End If
            End If
        End If
    End Sub

    Private Sub HandleTreeNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvAdvancedPermissions.NodeMouseClick
        Dim m As System.Windows.Forms.TreeNode = e.Node

        ' A click that follows a key press which set the flag is consumed here. That click gets no
        ' propagation, and the flag is reset.
        If _isDomainMode = True Then
            _isDomainMode = False
        ElseIf Not m.ImageKey = "Report" Then
            ' Uses the same branching as the key handler, but with the check state the node
            ' already has rather than a temporarily flipped one.
            If m.GetNodeCount(False) = 0 Then
                DatabaseHelper.SetParentNode(m)
            Else
                Dim retValue As Short
                retValue = DatabaseHelper.SetChildNodes(m, (m.Checked))
                If m.Parent Is Nothing = False Then
                    DatabaseHelper.SetParentNode(m)
                End If
            End If
        Else
            ' Clicking a "Report" node only focuses the tree and selects the node. Its check state
            ' is not propagated.
            trvAdvancedPermissions.Focus()
            trvAdvancedPermissions.SelectedNode = m
        End If

    End Sub

    Private Sub HandleWizardActivated(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub HandleWizardDeactivated(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Walks the option keys built by GetInputsFromUserListServerSelection. Key 0 enumerates a
    ''' single server or domain, and key 1 enumerates the computers of a saved profile. Other keys
    ''' are ignored. An exception stops the loop, is logged, and leaves any later keys unprocessed.
    ''' </summary>
    Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Int32, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)
        Dim mComputerName As String = String.Empty
        Dim ComputerListView As New List(Of String)
        Try
            For Each intOpt As Int32 In dctSelectedItems.Keys
                If intOpt = 0 Then
                    dctSelectedItems.TryGetValue(intOpt, mComputerName)
                    ' Keeps only the part after the first backslash. For "DOMAIN\HOST", InStr
                    ' returns 7 and Mid from position 8 gives "HOST".
                    If InStr(mComputerName, "\") <> 0 Then
                        mComputerName = Mid(mComputerName, InStr(mComputerName, "\") + 1)
                    End If
                    If Not String.IsNullOrEmpty(mComputerName) Then
                        PrepareEnumerationSource(mComputerName)
                        Dim resultTable As New List(Of String)
                        ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both
                        ' called every time, even though only the result matching the back end is
                        ' used.
                        Call BuildAccountTypeFilter(strDCQuery, lvwSelectedAccounts, mComputerName, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)

                    End If
                ElseIf intOpt = 1 Then
                    Dim D2 As String = String.Empty
                    dctSelectedItems.TryGetValue(intOpt, D2)
                    ' The combo placeholder text means no profile was chosen. In that case
                    ' ComputerListView stays empty.
                    If D2 <> "--Select a Profile--" Then
                        DatabaseHelper.GetComputerListView(D2, ComputerListView)
                        Dim QueryResult As New List(Of String)
                        Call CollectUnprocessedHosts(ComputerListView, "Reports-Enumeration-UserGroups", IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), QueryResult, GObj_DataHandler.GetTableResName("Enumerator"))
                        ' PrepareEnumerationDb runs only when CollectUnprocessedHosts put at least
                        ' one entry into QueryResult.
                        If QueryResult.Count > 0 Then PrepareEnumerationDb(QueryResult)
                    End If
                End If

                ' This block runs for key 0 even when the computer name is empty. When the name is
                ' not empty, BuildAccountTypeFilter therefore runs twice: once above and once
                ' here.
                If intOpt = 0 Then
                    'Adding Individual servers or Domains from scan options 
                    BuildAccountTypeFilter(strDCQuery, lvwSelectedAccounts, mComputerName, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                ElseIf intOpt = 1 Then
                    'Adding Profiles 
                    BuildGroupTypeFilter(lvwSelectedAccounts, ComputerListView, IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), IsUser, IsLocalGroup, isGlobalGroup)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "EnumerateSecurityPrincipals")
        End Try
    End Sub

    Private Sub PrepareEnumerationSource(ByVal mComputerName As String)
        Dim intIndex As Short
        Dim objResources As Enumerator
        Dim aryControlArray51() As String
        Dim resourceString As String

        aryControlArray51 = Nothing
        intIndex = 0
        Try
            ' Sets the resource and tab on the shared data handler before the Enumerator database
            ' is checked. Later calls that use GObj_DataHandler see these values.
            GObj_DataHandler.GStr_Resource = "Power Search"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objResources = New Enumerator
            objResources.GObj_DataHandler = GObj_DataHandler
            intIndex = 0
            ' ReDim with an upper bound of intIndex + 1 gives a two-element array. Only element 0
            ' receives the name with its prefix stripped.
            ReDim aryControlArray51(intIndex + 1)
            resourceString = mComputerName
            If InStr(resourceString, "\") <> 0 Then resourceString = Mid(resourceString, InStr(resourceString, "\") + 1)
            aryControlArray51(intIndex) = resourceString
            ' Only the MDB and SQL back ends prepare storage. Any other back-end value skips both
            ' checks.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        Catch ex As Exception
            ' Errors here are logged under the tag "CollectAllPrincipalAccounts", not under this
            ' method's name.
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "CollectAllPrincipalAccounts")
        Finally
            ' The Enumerator instance and the array are released whether or not an error occurred.
            objResources = Nothing
            aryControlArray51 = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns at most one entry. The server radio wins over the profile radio. When neither
    ''' applies, or when reading the selection form throws, the dictionary comes back empty.
    ''' </summary>
    Public Function GetInputsFromUserListServerSelection(ByRef objfrmUserSel As frmUserListServerSelection) As Dictionary(Of Int32, String)
        Dim dctOptn As New Dictionary(Of Int32, String)
        Try
            If objfrmUserSel.SelectServerRadio.Checked = True Then
                Dim mStr_DomainName As String = String.Empty
                ' The TreeNodeCollection key indexer returns Nothing when no "dc" node exists.
                ' Reading FirstNode then throws, the error is logged, and no key 0 entry is added.
                mStr_DomainName = objfrmUserSel.tvwSelected.Nodes("dc").FirstNode.Text
                dctOptn.Add(0, mStr_DomainName)
            ElseIf objfrmUserSel.ProfileComputerRadio.Checked = True AndAlso objfrmUserSel.SavedProfilesCombo.SelectedItem.ToString() <> "--Select a Profile--" Then
                dctOptn.Add(1, objfrmUserSel.SavedProfilesCombo.Text)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "GetInputsFromUserListServerSelection")
        End Try
        GetInputsFromUserListServerSelection = dctOptn
    End Function

    Private Sub HandleAddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim blnValidName As Boolean
        Dim strAccountName As String = String.Empty

        ' An empty or blank entry never reaches validation, so blnValidName stays False and the
        ' format message is shown.
        Dim strInput As String = Trim(AccountNameTextBox.Text)
        If Not String.IsNullOrEmpty(strInput) Then
            blnValidName = DatabaseHelper.IsValidAccountName(strInput)
        End If

        If blnValidName Then
            If DatabaseHelper.ListItemPresent(lvwSelectedAccounts, strInput) = False Then
                ' The item key is the lower-cased name and the displayed text keeps the original
                ' casing.
                lvwSelectedAccounts.Items.Add(LCase(strInput), strInput, "")
                AccountNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(NTFSAuditorCommon.mGlob.Quotes(strInput) & " " & "already exists in the list.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' The first item is reselected after every attempt, whether or not the add succeeded.
        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items(0).Selected = True
        End If

        If AccountNameTextBox.Enabled = True Then
            AccountNameTextBox.Focus()
        End If

        Call OnSearchReset()

        ' Cancel is enabled only while at least one account is listed.
        cmdCancel.Enabled = (lvwSelectedAccounts.Items.Count > 0)

    End Sub

    Private Sub SetAccountTextBoxTooltip(ByVal sender As Object, ByVal e As System.EventArgs)

        Call ShowToolTip("Enter user or group account names for which you" & vbNewLine & "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & "Example. " & vbNewLine & "For Builtin account, BUILTIN\Administrators" & vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine & "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
        Call ShowToolTip("Enter user or group account names for which you" & vbNewLine & "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & "Example. " & vbNewLine & "For Builtin account, BUILTIN\Administrators" & vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine & "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

    End Sub

    Private Sub HandleAccountKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.Enter Then
        End If
    End Sub

    Private Sub HandleCreateProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Profile creation is handled entirely by DatabaseHelper, which is given the profile combo
        ' box.
        Call DatabaseHelper.CreateAccountProfile(AccountComboBox)
    End Sub
    '9940-- Edit a saved profile 
    Private Sub HandleEditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strEditprofile As String = String.Empty
        Dim strDctItemName As String
        strDctItemName = String.Empty
        Try
            ' Requires a real selection, and entries whose item data is -1 are skipped. The text
            ' at the selected index is what is passed to EditAccountProfile.
            If AccountComboBox.Items.Count > 0 AndAlso AccountComboBox.SelectedIndex >= 0 Then
                If (Compatibility.VB6.GetItemData(AccountComboBox, AccountComboBox.SelectedIndex) <> -1) Then
                    strEditprofile = Compatibility.VB6.GetItemString(AccountComboBox, AccountComboBox.SelectedIndex)
                    Call DatabaseHelper.EditAccountProfile(strEditprofile)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

    '9975-- Click event for add button 
    Private Sub HandleAddAllClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' Adding items is handed to objStatusUpdater under the process name "AddItems", with
            ' this form as the owner. The reset and the Cancel state then follow.
            objStatusUpdater.StartProcess(Me, "AddItems", Nothing)
            Call OnSearchReset()
            cmdCancel.Enabled = (lvwSelectedAccounts.Items.Count > 0)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cmdAddAll_Click")
        End Try

    End Sub

    '9940-- This is the selection event for the combo box that displays the saved user profile items 
    Private Sub HandleSavedProfileChanged2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AccountComboBox.SelectedIndexChanged
        Dim p_Dct_DctUserAccounts As New Dictionary(Of String, List(Of String))
        Try
            ' The placeholder and empty text are both skipped. OnSearchReset still runs in every
            ' case.
            If AccountComboBox.Items.Count > 0 _
               AndAlso (AccountComboBox.Text.ToString() <> "--Select a Profile--" And _
               AccountComboBox.Text.ToString() <> "") Then
                DatabaseHelper.GetSavedUserAccounts(AccountComboBox.Text, p_Dct_DctUserAccounts)
                AddAccountsFromProfile(lvwSelectedAccounts, p_Dct_DctUserAccounts)
            End If
            Call OnSearchReset()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "cboSavedUserProfiiles")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the checkbox captions, not stored names. For DACL, chkAllow pairs with Allow
    ''' and chkDeny with Deny. For SACL, chkFailure pairs with Failure,
    ''' chkSuccess with Success and chkAll with Both Success and Failure,
    ''' matching InitializeSelectedAceType. Any other ACEOption gives an empty list.
    ''' </summary>
    Public Function GetSelectedAceType() As List(Of String)
        ' Captions are added in a fixed order: Allow then Deny, or Failure, Success, All. For
        ' example, with Success and All checked under SACL, the list is the Success caption
        ' followed by the All caption.
        Dim lstSelectedAceType As New List(Of String)
        Try
            If ACEOption = "DACL" Then
                If chkAllow.Checked = True Then
                    lstSelectedAceType.Add(chkAllow.Text)
                End If
                If chkDeny.Checked = True Then
                    lstSelectedAceType.Add(chkDeny.Text)
                End If

            ElseIf ACEOption = "SACL" Then
                If chkFailure.Checked = True Then
                    lstSelectedAceType.Add(chkFailure.Text)
                End If
                If chkSuccess.Checked = True Then
                    lstSelectedAceType.Add(chkSuccess.Text)
                End If
                If chkAll.Checked = True Then
                    lstSelectedAceType.Add(chkAll.Text)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "GetSelectedAceType")
        End Try
        Return lstSelectedAceType
    End Function

    ''' <summary>
    ''' Adds the text of each checked node to BasicPermissions or AdvancedPermissions, depending on
    ''' whether it starts with "b" or "a" in any case. Text that starts with any other letter is
    ''' ignored. The lists are not cleared here, so entries build up across calls. The method
    ''' returns True if any node in the tree is checked.
    ''' </summary>
    Private Function CollectCheckedPermissions(ByRef tvw As TreeView) As Boolean
        Dim blnChecked As Boolean = False
        For Each mNode As TreeNode In tvw.Nodes
            If mNode.Checked Then
                blnChecked = True
                If mNode.Text.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    ' List.Contains compares case-sensitively, while the prefix test ignores case.
                    ' "Basic: Read" and "basic: read" would therefore both be added.
                    If Not BasicPermissions.Contains(mNode.Text) Then
                        BasicPermissions.Add(mNode.Text)
                    End If
                ElseIf mNode.Text.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(mNode.Text) Then
                        AdvancedPermissions.Add(mNode.Text)
                    End If
                End If
            End If
            ' A checked root is seen again inside CollectNodePermissions. The Contains checks keep
            ' its text from being added twice.
            CollectNodePermissions(mNode, blnChecked)
        Next
        Return blnChecked
    End Function

    Private Sub CollectNodePermissions(ByVal e As TreeNode, ByRef blnChecked As Boolean)
        Dim n As TreeNode
        Dim strPermission As String
        ' blnChecked is only ever raised to True, so one checked node anywhere makes the final
        ' result True.
        If e.Checked = True Then
            blnChecked = True
            strPermission = e.Text
            If strPermission.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                If Not BasicPermissions.Contains(strPermission) Then
                    BasicPermissions.Add(strPermission)
                End If
            ElseIf strPermission.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                If Not AdvancedPermissions.Contains(strPermission) Then
                    AdvancedPermissions.Add(strPermission)
                End If
            End If
        End If
        ' Each child is visited by the recursive call and then tested again in this loop. Only the
        ' Contains checks keep the permission lists free of duplicates.
        For Each n In e.Nodes
            CollectNodePermissions(n, blnChecked)
            If n.Checked = True Then
                strPermission = n.Text
                If strPermission.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not BasicPermissions.Contains(strPermission) Then
                        BasicPermissions.Add(strPermission)
                    End If
                ElseIf strPermission.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(strPermission) Then
                        AdvancedPermissions.Add(strPermission)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub LoadAccountsIntoList(ByRef listwnd As ListView, ByRef strTaskname As String, ByRef strConnectionString As String)


        Dim blnReadRegistry As Boolean
        Dim BlnResult As Object = Nothing
        Dim adoRs As Object = Nothing
        blnReadRegistry = False
        Dim RetVal As Boolean = False
        ' The list is cleared before anything is read. If the connection fails, or the back end is
        ' neither MDB nor SQL, the list stays empty.
        listwnd.Items.Clear()

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' The objects are late-bound ADODB COM objects held as Object. This requires late
            ' binding to be allowed. BlnResult holds the recordset.
            adoRs = CreateObject("ADODB.Connection")
            blnReadRegistry = NTFSAuditorCommon.mGlob.OpenConnection(adoRs, strConnectionString)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            blnReadRegistry = DatabaseHelper.OpenDBConnectionEx(adoRs, strConnectionString)
        End If

        If blnReadRegistry = True Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                BlnResult = CreateObject("ADODB.Recordset")
                ' The two back ends read different tables: tblAccountsList for MDB and
                ' PowerSearchtblAccountsList for SQL. Both filter on the task name, wrapped by
                ' Quotes.
                RetVal = NTFSAuditorCommon.mGlob.OpenRecordSet(BlnResult, "Select * from [tblAccountsList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskname), adoRs, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                RetVal = mGlob.OpenRecordsetEx(adoRs, BlnResult, "Select * from [PowerSearchtblAccountsList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskname))
            End If

            If RetVal = True Then

                While Not BlnResult.EOF
                    ' Each row becomes one item, keyed by the lower-cased account name, with the
                    ' ServerName column stored in Tag.
                    listwnd.Items.Add(LCase(BlnResult("Account Name").Value), BlnResult("Account Name").Value, "").Tag = BlnResult("ServerName").Value
                    BlnResult.MoveNext()
                End While
                ' The recordset is closed only if it was opened, and with the helper that matches
                ' the back end. The connection is then closed the same way.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(BlnResult, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(BlnResult)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(adoRs)
            Else
                DatabaseHelper.CloseDBConnectionEx(adoRs)
            End If

        End If
        If listwnd.Items.Count > 0 Then
        End If


    End Sub


    ''' <summary>
    ''' Chooses the DACL or SACL table from ACEOption. Any other option passes an empty table name.
    ''' </summary>
    Public Sub InitializeSelectedAceType(ByVal ReportName As String)
        Dim strAceName As New List(Of String)
        Dim strTableName As String = String.Empty
        Try
            If ACEOption = "DACL" Then
                strTableName = "tblSelectedAceTypes"
            ElseIf ACEOption = "SACL" Then
                strTableName = "tblSelectedAuditTypes"
            End If
            DatabaseHelper.GetSelectedAceList(strTableName, ReportName, strAceName)
            ' Only sets boxes to checked and never clears them, so boxes already checked before
            ' the call stay checked. Names that do not match a caption exactly are ignored.
            For Each SelectedAceName As String In strAceName
                If ACEOption = "DACL" Then
                    If SelectedAceName = "Allow" Then
                        chkAllow.Checked = True
                    ElseIf SelectedAceName = "Deny" Then
                        chkDeny.Checked = True
                    End If
                ElseIf ACEOption = "SACL" Then
                    If SelectedAceName = "Success" Then
                        chkSuccess.Checked = True
                    ElseIf SelectedAceName = "Failure" Then
                        chkFailure.Checked = True
                    ElseIf SelectedAceName = "Both Success and Failure" Then
                        chkAll.Checked = True
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerSearchWizard", "InitializeSelectedAceType")

        End Try
    End Sub

End Class
End Namespace
