' Backs part of the export scheduling form: it fills account list views from a profile dictionary
' or from another list view, gathers checked servers from a tree into SelectedDC and SelectedWk,
' and saves a profile row to the hosts table. GetSelectedServers must run before the status
' updater raises AddAllDCAccounts, since that handler loads accounts only for the servers those
' two dictionaries hold. ValidateDeliveryOptions and IsValidRunAsName check wizard input against
' _currentStep2, the delivery check boxes and the Run As box, warning the user as they go.
' Failures are caught and written through WriteToLog rather than passed to callers.
Imports Pelvera.Office.Application.UI
Imports Pelvera.ReportViewer.Manager
Imports System.Data.Sql
Imports System.IO.Path
Imports System.Security.Cryptography

Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports NTFSAUDITOR


Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits Form

#Region " "

    ''' <summary>
    ''' Adds one row per dictionary key that ListItemPresent does not find in the list view, using
    ''' the key as both item key and text. Entry 0 of the key's string list becomes the second
    ''' column's text and entry 1, when present, that column's Tag; for example key DOM\ann with
    ''' {"DOM", "p1"} gives a row DOM\ann | DOM with Tag p1. An empty list yields a blank second
    ''' column, and keys already shown are skipped, so repeating a call with the same profile adds
    ''' nothing.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As ListView, dctUserAccounts As Dictionary(Of String, List(Of String)))
        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each strListItem As String In dctUserAccounts.Keys
                    Dim lstObjProp As New List(Of String)
                    ' Keys come from the dictionary itself, so the lookup finds the key and
                    ' replaces the empty list created above with the stored one.
                    dctUserAccounts.TryGetValue(strListItem, lstObjProp)
                    If Not ListItemPresent(objListView, strListItem) Then
                        Dim lstItem As ListViewItem = objListView.Items.Add(strListItem, strListItem, "")
                        ' Items.Add returns an item whose only subitem is its own text, so the
                        ' insert at index 1 in the other branch is what creates the second column.
                        If lstItem.SubItems.Count > 1 Then
                            If lstObjProp.Count > 0 Then
                                lstItem.SubItems(0).Text = lstObjProp(0).ToString
                                If lstObjProp.Count >= 2 Then
                                    lstItem.SubItems(0).Tag = lstObjProp(1).ToString
                                End If
                            End If
                        Else
                            Dim lstSubItem As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem
                            If lstObjProp.Count > 0 Then
                                lstSubItem.Text = lstObjProp(0).ToString
                                If lstObjProp.Count >= 2 Then
                                    lstSubItem.Tag = lstObjProp(1).ToString
                                End If
                            End If
                            lstItem.SubItems.Insert(1, lstSubItem)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any exception, such as a Nothing list for a key, ends the loop, so keys after it
            ' stay out of the list view.
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "AddAccountFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the stored rows for one report name and enum object type with a single
    ''' profile-based row: matching rows are deleted first, then one row with an empty Host Name,
    ''' HostOption 3 and the profile name is appended. The backend setting decides, at each step,
    ''' whether the MDB helpers or the SQL helpers open and close the connection and recordset.
    ''' </summary>
    Private Sub SaveProfileToEnumTable(strReportName As String,
                                        ByRef strEnumObject As String,
                                        strProfileName As String)
        Dim objTempConnection As Object = Nothing
        Dim objTempRecordset As Object = Nothing
        Dim blnConnected As Boolean
        Dim blnRecExist As Boolean
        Dim strSQL As String = String.Empty
        Dim strTempReportName As String = String.Empty
        Dim strTempObjList As String = String.Empty
        Dim strHstTbl As String = String.Empty

        blnConnected = False
        blnRecExist = False
        strHstTbl = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                objTempConnection = CreateObject("ADODB.Connection")
                blnConnected = OpenConnection(objTempConnection, GObj_DataHandler.DbName("TempScheduleInfo"))
            Else
                blnConnected = OpenDBConnectionEx(objTempConnection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                ' Only the SQL path sets a table prefix; under MDB strHstTbl stays empty, so the
                ' delete below targets [tblHostsListForObjectEnum] with no prefix.
                strHstTbl = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            If blnConnected Then
                strTempReportName = strReportName
                ' Deleting before the insert stops repeated saves from stacking rows for the same
                ' report and type.
                objTempConnection.Execute("Delete from [" & strHstTbl & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strTempReportName) & " and [Enum Object Type] = " & Quotes(strEnumObject), , adExecuteNoRecords)

                ' The where 1=2 filter matches no rows, so the recordset opens with the table's
                ' columns but no data and AddNew only appends.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    objTempRecordset = CreateObject("ADODB.Recordset")
                    blnRecExist = OpenRecordSet(objTempRecordset, "Select * from tblHostsListForObjectEnum where 1=2", objTempConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    blnRecExist = OpenRecordsetEx(objTempConnection, objTempRecordset, "Select * from [" & strHstTbl & "tblHostsListForObjectEnum] where 1=2")
                End If

                ' If the recordset fails to open, nothing is inserted, yet the delete has already
                ' run, leaving the report and type with no rows.
                If blnRecExist Then
                    objTempRecordset.AddNew()
                    objTempRecordset("Host Name") = String.Empty
                    objTempRecordset("Report Name") = strTempReportName
                    objTempRecordset("Enum Object Type") = strEnumObject
                    objTempRecordset("HostOption") = 3
                    objTempRecordset("ProfileName") = strProfileName
                    objTempRecordset.Update()

                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objTempRecordset)
                    Else
                        CloseRecordsetEx(objTempRecordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(objTempConnection)
                Else
                    CloseDBConnectionEx(objTempConnection)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "AddAccountProfileToDBUserEnumeration")
            ' The flags record what was opened, so cleanup after a failure closes only those
            ' objects, with the same backend split as the normal path.
            If blnRecExist AndAlso objTempRecordset IsNot Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objTempRecordset)
                Else
                    CloseRecordsetEx(objTempRecordset)
                End If
            End If
            If blnConnected AndAlso objTempConnection IsNot Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(objTempConnection)
                Else
                    CloseDBConnectionEx(objTempConnection)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns False, after a warning box, when the wizard has reached the step at which delivery
    ''' applies and none of Export, Print or E-mail is checked; earlier steps pass. Standard reports
    ''' use step 4 when both domain and server flags are set and step 3 otherwise. Example:
    ''' standard, domain only, _currentStep2 = 3, all three unchecked gives the warning and False;
    ''' at step 2 the boxes are not looked at and the result is True.
    ''' </summary>
    Public Function ValidateDeliveryOptions(IsPermission As Boolean, IsPermUserSel As Boolean,
                                    ByVal IsDomainreport As Boolean, ByVal IsServerreport As Boolean,
                                    ByVal istandard As Boolean) As Boolean
        Dim bVal As Boolean = True
        Try
            If istandard Then
                If IsDomainreport And IsServerreport Then
                    If _currentStep2 >= 4 Then
                        If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                            bVal = False
                        End If
                    End If
                ElseIf IsDomainreport Or IsServerreport Then
                    If _currentStep2 >= 3 Then
                        If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                            bVal = False
                        End If
                    End If
                Else
                    If _currentStep2 >= 3 Then
                        If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                            bVal = False
                        End If
                    End If
                End If
            Else
                ' Other reports use step 3 only for a permission report without a user selection;
                ' a permission report with one, and domain, server or other reports, use step 4.
                If IsPermission Then
                    If Not IsPermUserSel Then
                        If _currentStep2 >= 3 Then
                            If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
                                MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                bVal = False
                            End If
                        End If
                    Else
                        If _currentStep2 >= 4 Then
                            If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
                                MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                                bVal = False
                            End If
                        End If
                    End If
                ElseIf IsDomainreport Then
                    If _currentStep2 >= 4 Then
                        If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                            bVal = False
                        End If
                    End If
                ElseIf IsServerreport Then
                    If _currentStep2 >= 4 Then
                        If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                            bVal = False
                        End If
                    End If
                Else
                    If _currentStep2 >= 4 Then
                        If ChkExport.CheckState = CheckState.Unchecked And ChkPrint.CheckState = CheckState.Unchecked And chkemail.CheckState = CheckState.Unchecked Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                            bVal = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' An exception is logged and the result so far, True unless a check already failed, is
            ' returned.
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "ValidateDeliveryOptions")
        End Try
        Return bVal
    End Function

    Public Function IsValidRunAsName(strRunAsUserName As String) As Boolean
        Dim bIsValidRunAsName As Boolean = False
        Try
            If Not String.IsNullOrEmpty(strRunAsUserName) Then
                If IsValidAccountName(strRunAsUserName) Then
                    bIsValidRunAsName = True
                Else
                    bIsValidRunAsName = False
                    ShowTip(ToolTip1, "Enter a valid user name in domain\username format.", txtRunas, "NTFS Security Auditor", ToolTipIcon.Info)
                    ShowTip(ToolTip1, "Enter a valid user name in domain\username format.", txtRunas, "NTFS Security Auditor", ToolTipIcon.Info)
                End If
            Else
                bIsValidRunAsName = False
                ShowTip(ToolTip1, "Enter a value for 'Run As'.", txtRunas, "NTFS Security Auditor", ToolTipIcon.Info)
                ShowTip(ToolTip1, "Enter a value for 'Run As'.", txtRunas, "NTFS Security Auditor", ToolTipIcon.Info)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "IsValidRunAsName")
        End Try
        Return bIsValidRunAsName
    End Function

    ''' <summary>
    ''' Opens the account browser modally; only an OK result passes its tvwUserListServers tree to
    ''' CollectSelectedUsers. The dialog is disposed whichever button closed it, and
    ''' UpdateRemoveButtonState runs afterwards so the remove button matches the list as it stands
    ''' once the dialog has closed.
    ''' </summary>
    Private Sub cmdBrowse_Click_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowseAccounts.Click
        Dim objAccLoadDlg As New NTFSAuditorDomainScanner.frmAccLoadDlg
        Dim frmAccLoadDlg_DialogResult As DialogResult = New DialogResult
        Try
            frmAccLoadDlg_DialogResult = objAccLoadDlg.ShowDialog()

            If frmAccLoadDlg_DialogResult = DialogResult.OK Then
                CollectSelectedUsers(objAccLoadDlg.tvwUserListServers, False, False)

            End If
            objAccLoadDlg.Dispose()
            objAccLoadDlg = Nothing

            UpdateRemoveButtonState()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdBrowse_Click_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds SelectedDC and SelectedWk from the checked nodes of tvwUserListServers. Clearing first
    ''' keeps servers that were unchecked since the last call out of them.
    ''' </summary>
    Public Sub GetSelectedServers(ByRef trvServers As TreeView)
        Dim CurrentNode As TreeNode
        Dim arrValues() As String = Nothing
        Dim StrName As String = String.Empty

        Try
            SelectedDC.Clear()
            SelectedWk.Clear()

            ' Each root is offered once here and again at the start of SearchSubNodes, which also
            ' offers each child twice; the ContainsKey checks in AddSelecetedServerstoDictionary
            ' keep these repeat visits from adding a server twice.
            For Each CurrentNode In tvwUserListServers.Nodes
                If CurrentNode.Checked Then
                    Call AddSelecetedServerstoDictionary(CurrentNode)
                End If
                SearchSubNodes(CurrentNode)
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "GetSelectedServers")
        End Try
    End Sub

    ''' <summary>
    ''' Records a node only when its Tag is server in any case, keyed by the node's text with the
    ''' grandparent's text as the domain. The parent's Tag picks the set: DC goes to SelectedDC, WKC
    ''' to SelectedWk, and any other tag is ignored. Example: SRV1 tagged server under a node tagged
    ''' DC under CORP gives SelectedDC("SRV1") = "CORP". A name already present keeps the domain it
    ''' was first added with.
    ''' </summary>
    Public Sub AddSelecetedServerstoDictionary(ByVal CurrentNode As TreeNode)
        Dim StrName As String = String.Empty
        Dim strTag As String = String.Empty
        Dim strParentTag As String = String.Empty
        Dim strDomain As String = String.Empty

        Try
            strTag = CStr(CurrentNode.Tag)
            If String.Equals("server", strTag, StringComparison.InvariantCultureIgnoreCase) Then
                StrName = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    strParentTag = CStr(CurrentNode.Parent.Tag)
                    ' This expects a domain, group, server tree; a server whose parent is a root
                    ' node has no grandparent, and the resulting exception is logged and that node
                    ' skipped.
                    strDomain = CurrentNode.Parent.Parent.Text
                    If String.Equals(strParentTag, "DC", StringComparison.InvariantCultureIgnoreCase) Then
                        If Not SelectedDC.ContainsKey(StrName) Then
                            SelectedDC.Add(StrName, strDomain)
                        End If
                    ElseIf String.Equals(strParentTag, "WKC", StringComparison.InvariantCultureIgnoreCase) Then
                        If Not SelectedWk.ContainsKey(StrName) Then
                            SelectedWk.Add(StrName, strDomain)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "AddSelecetedSeverstoDictionary")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the subtree depth first, offering each checked node to
    ''' AddSelecetedServerstoDictionary. Every recursive call has its own Try, so an exception
    ''' deeper in one child's subtree is logged there and the loop here goes on to that child's
    ''' siblings.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Dim CurrentNode As TreeNode
        Try
            If PresentNode.Checked Then
                AddSelecetedServerstoDictionary(PresentNode)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each CurrentNode In PresentNode.Nodes
                    If CurrentNode.Checked Then
                        AddSelecetedServerstoDictionary(CurrentNode)
                    End If
                    SearchSubNodes(CurrentNode)
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SearchSubNodes")
        End Try
    End Sub

    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "AddAllItems")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when objStatusUpdater raises ProcessStart; the progress display is made non-cancellable
    ''' and set to marquee style before any work. AddAllDCAccounts loads accounts for the servers in
    ''' SelectedDC and then SelectedWk, so it sees only what GetSelectedServers last collected.
    ''' Process names other than the two listed do nothing.
    ''' </summary>
    Private Sub OnStatusProcessStart(sender As Object, e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim strDC, strwk As String
        Try
            Dim ProcessName As String = e.ProcessName
            Select Case ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    For Each strDC In SelectedDC.Keys
                        ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both
                        ' called on each pass before the backend check picks the MDB file name or
                        ' the SQL database name for Enumerator.
                        AddDCAllAccountsListToListView(strDC, CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
                    Next
                    For Each strwk In SelectedWk.Keys
                        AddAllWksAccountsListToListView(strwk, CStr(IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
                    Next
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "objStatusUpdater_ProcessStart")
        End Try
    End Sub

    ''' <summary>
    ''' Reads rows from ObjTargetImages and adds them to ObjCurrentImages, skipping names
    ''' ListItemPresent already finds there. Each new row takes the source row's text plus its
    ''' second column's text and Tag; a source row without a second column throws on SubItems(1),
    ''' which is logged and stops the copy of the remaining rows.
    ''' </summary>
    Private Sub CopySelectedAccounts(ByRef ObjTargetImages As ListView, ByRef ObjCurrentImages As ListView)
        Dim oLVItem As ListViewItem = New ListViewItem
        Dim StrDomainName, StrImagesPath As String
        StrDomainName = String.Empty
        StrImagesPath = String.Empty
        Dim objLvItem As ListViewItem
        Dim objLvSubItem As ListViewItem.ListViewSubItem
        Try
            For Each objLvItem In ObjTargetImages.Items
                If Not ListItemPresent(ObjCurrentImages, objLvItem.Text) Then
                    'Add account name from source list to destination listview
                    oLVItem = ObjCurrentImages.Items.Add(objLvItem.Text, objLvItem.Text, "")
                    ' A row just added holds only subitem 0, so the insert at index 1 below is
                    ' what gives it the copied second column.
                    If oLVItem.SubItems.Count > 2 Then
                        StrDomainName = objLvItem.SubItems(1).Text
                        StrImagesPath = CStr(objLvItem.SubItems(1).Tag)
                        oLVItem.SubItems(0).Text = StrDomainName
                        oLVItem.SubItems(0).Tag = StrImagesPath
                    Else
                        objLvSubItem = New ListViewItem.ListViewSubItem
                        StrDomainName = objLvItem.SubItems(1).Text
                        objLvSubItem.Text = StrDomainName
                        objLvSubItem.Tag = objLvItem.SubItems(1).Tag
                        oLVItem.SubItems.Insert(1, objLvSubItem)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "AllSelectedEnumAccounts")
        End Try
    End Sub

#End Region

End Class
End Namespace
