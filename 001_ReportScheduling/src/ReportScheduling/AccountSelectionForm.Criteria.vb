Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Needs a selected node in tvwInput. Rebuilds both criteria trees from the report and checks
	''' the first entry of each.
	''' </summary>
	Private Sub LoadCriteria()
		' *************************************************************
		' Procedure      : LoadCriteria
		' DateTime       : 7/30/2005 20:11
		' Parameters In  : <None>
		' Returns        : <None>
		' *************************************************************
		
		Dim Lbool_Criteria2Req As Boolean
		Dim Lint_Index As Short
		Dim LInt_ReportTag As Short
		Dim L_ObjReports As Object
		Dim Lstr_Criteria1() As String
		Dim Lstr_Criteria2() As String
		'Purpose : This fn is used to load the criteria1 and Criteria2 frames with the respective
		'          report specific criterias based on the selected report
		tvwCriteria1.Nodes.Clear()
		' Both trees are cleared up front so that an early exit below leaves criteria2 empty
		' instead of showing the previous report's entries.
		tvwCriteria2.Nodes.Clear()
		L_ObjReports = New NTFSAuditorManager.Reports()
		L_ObjReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
		StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name
		'UPGRADE_WARNING: Couldn't resolve default property of object L_ObjReports.GetCriteria1(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Lstr_Criteria1 = VB6.CopyArray(L_ObjReports.GetCriteria1)
		For Lint_Index = 0 To UBound(Lstr_Criteria1)
			tvwCriteria1.Nodes.Add(Lstr_Criteria1(Lint_Index))
		Next 
		Erase Lstr_Criteria1
		
		frCriteria1.Text = CStr(L_ObjReports.GetCriteria1Caption())
		' Assumes at least one criteria1 entry, since Item(0) throws on an empty collection.
		tvwCriteria1.Nodes.Item(0).Checked = True
		
		'If the report tag is greater than 100 then criteria2 is hidden and the
		'function is exited
		LInt_ReportTag = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
		' The node name must be "Report" plus a number, or CShort fails above. For "Report105" the
		' tag is 105 and criteria2 is hidden; for "Report12" it is 12 and the report object
		' decides.
		If LInt_ReportTag > 100 Then
			SetCriteria2Visible(False)
			'UPGRADE_NOTE: Object L_ObjReports may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
			L_ObjReports = Nothing
			Exit Sub
		End If
		
		'+ Check to see if criteria2 is required for the selected report
		Lbool_Criteria2Req = L_ObjReports.IsCriteria2Required(tvwInput.SelectedNode.Name)
		
		'Criteria2 is shown only if it is required; otherwise the function exits
		SetCriteria2Visible(Lbool_Criteria2Req)
		If Not Lbool_Criteria2Req Then
			'UPGRADE_NOTE: Object L_ObjReports may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
			L_ObjReports = Nothing
			Exit Sub
		End If
		
		'If Lbool_Criteria2Req = True, then fill criteria2 with the corresponding report specific
		'values
		'UPGRADE_WARNING: Couldn't resolve default property of object L_ObjReports.GetCriteria2(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Lstr_Criteria2 = VB6.CopyArray(L_ObjReports.GetCriteria2)
		For Lint_Index = 0 To UBound(Lstr_Criteria2)
			tvwCriteria2.Nodes.Add(Lstr_Criteria2(Lint_Index))
		Next 
		
		frCriteria2.Text = CStr(L_ObjReports.GetCriteria2Caption())
		' Same rule for criteria2: the list must hold at least one entry.
		tvwCriteria2.Nodes.Item(0).Checked = True
		
		'UPGRADE_NOTE: Object L_ObjReports may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		L_ObjReports = Nothing
	End Sub
	
	'UPGRADE_NOTE: bCritLog was upgraded to bCritLog_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
	Private Function ValidateInput(Optional ByVal bShowWarningMsg As Boolean = True, Optional ByVal bCritLog_Renamed As Boolean = False) As Boolean
		' *************************************************************
		' Procedure      : ValidateInput
		' DateTime       : 5/26/2005 12:57
		' Parameters In  : [bShowWarningMsg]-Boolean
		' Returns        : (Boolean)
		' *************************************************************
		
		Dim LInt_Index As Short
		' Returns False at the first failed check. With bCritLog_Renamed set, the duplicate check
		' is skipped and at least one checked account is required instead.
		Dim Lbol_ValStatus As Boolean
		Dim LStr_NodeText As String
		Dim LInt_SelOption As Short
		'Purpose : This fn validates the account type options and returns true or false accordingly
		'If the optDomName(0) checked then domain name is validated else server name is validated
		Lbol_ValStatus = False
		' Nothing in this function turns the button back on, on any return path.
		If bShowWarningMsg Then cmdCancel.Enabled = False
		' Maps the options to 0 for domain, 1 for server and 2 for neither; only 2 fails.
		If optDom0.Checked = True Then
			LInt_Index = 0
		Else
			LInt_Index = 1
			If optDom1.Checked = True Then GoTo EndIf1
			LInt_Index = 2
		End If
EndIf1: 
		If LInt_Index > 1 Then
			If bShowWarningMsg Then
				MsgBox("Please select either Domain or Server option", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "NTFS Security Auditor")
			End If
			ValidateInput = Lbol_ValStatus
			Exit Function
		End If
		
		'Verify if txtDomName is not empty
		'Verify if txtDomName does not contain any invalid characters
		If Len(Trim(txtDomName.Text)) = 0 Then
			If bShowWarningMsg Then
				MsgBox(IIf(optDom0.Checked = True, "Domain", "Server") & " name cannot be empty", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				txtDomName.Focus()
			End If
			ValidateInput = Lbol_ValStatus
			Exit Function
		ElseIf InStr(Trim(txtDomName.Text), "\") Then 
			If bShowWarningMsg Then
				MsgBox("Invalid '\' character in " & IIf(optDom0.Checked = True, "Domain", "Server") & " name", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				txtDomName.Focus()
			End If
			ValidateInput = Lbol_ValStatus
			Exit Function
		End If
		
		'Verify if txtAcctName is not empty
		'Verify if txtAcctName does not contain any invalid characters
		If Len(Trim(txtAcctName.Text)) = 0 Then
			If bShowWarningMsg Then
				MsgBox("Account name cannot be empty", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				txtAcctName.Focus()
			End If
			ValidateInput = Lbol_ValStatus
			Exit Function
		ElseIf InStr(Trim(txtAcctName.Text), "\") Then 
			If bShowWarningMsg Then
				MsgBox("Invalid '\' character in account name", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				txtAcctName.Focus()
			End If
			ValidateInput = Lbol_ValStatus
			Exit Function
		End If
		
		'Verify if any option in the account type is selected
		If optAcctType0.Checked = True Then
			LInt_SelOption = 0
		Else
			LInt_SelOption = 1
			If optAcctType1.Checked = True Then GoTo EndIf5
			LInt_SelOption = 2
			If optAcctType2.Checked = True Then GoTo EndIf5
			LInt_SelOption = 3
		End If
EndIf5: 
		If LInt_SelOption > 2 Then
			If bShowWarningMsg Then
				MsgBox("Please select an account type", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "NTFS Security Auditor")
			End If
			ValidateInput = Lbol_ValStatus
			Exit Function
		End If
		
		If bCritLog_Renamed = False Then 'for the reports criterialog, ignore the check condition.
			'+ Check to see if the text in the txtAcctTypes is not already added to the list
			On Error Resume Next
			Err.Clear()
			' LoadAccounts stores every key in lower case, so the lookup lowercases too; this
			' first lookup matches the bare account name.
			LStr_NodeText = tvwAccounts.Nodes.Item(Trim(LCase(txtAcctName.Text))).Text
			If Err.Number = 0 Then
				'Err.Number = 0 indicates account name exists in node collection.
				If bShowWarningMsg Then
					MsgBox("The specified account name already exists in the list", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				End If
				ValidateInput = Lbol_ValStatus
				Exit Function
			End If
			Err.Clear()
			' The second lookup matches the "domain\account" form, which is why a backslash is
			' refused inside either name.
			LStr_NodeText = Trim(txtDomName.Text) & "\" & Trim(txtAcctName.Text)
			LStr_NodeText = tvwAccounts.Nodes.Item(LCase(LStr_NodeText)).Text
			If Err.Number = 0 Then
				'Err.Number = 0 indicates account name exists in node collection.
				If bShowWarningMsg Then
					MsgBox("The specified account name already exists in the list", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "NTFS Security Auditor")
				End If
				ValidateInput = Lbol_ValStatus
				Exit Function
			End If
		End If
		
		' Also reached with bCritLog_Renamed set, where error trapping was never turned on.
		On Error GoTo 0
		'**************************************************************
		'for criterialog validation, reset cmdok enable condition
		'**************************************************************
		If bCritLog_Renamed = True Then
			For LInt_Index = 0 To tvwAccounts.Nodes.Count - 1
				If tvwAccounts.Nodes.Item(LInt_Index).Checked = True Then Exit For
			Next 
			
			' When no account is checked, the loop ends with LInt_Index equal to Count, and the
			' function returns its default False. For example, 3 nodes with none checked gives 3.
			' An empty list also returns False.
			If LInt_Index >= tvwAccounts.Nodes.Count Then Exit Function
		End If
		'**************************************************************
		Lbol_ValStatus = True
		ValidateInput = Lbol_ValStatus
	End Function
	
	''' <summary>
	''' Needs a selected node in tvwInput. Fills the account tree with the report's criteria2
	''' entries, then with the accounts saved for it in the Schedule database.
	''' </summary>
	Private Sub LoadAccounts()
		' *************************************************************
		' Procedure      : LoadAccounts
		' DateTime       : 5/26/2005 12:57
		' Parameters In  : <None>
		' Returns        : <None>
		' *************************************************************
		
		Dim Lint_Index As Short
		Dim Lstr_CriteriaList() As String
		Dim L_ObjReports As Object
		Dim LObj_Cn As Object
		Dim LObj_Rs As Object
		Dim LvwitmItem As System.Windows.Forms.TreeNode
		'Purpose : This fn is used to fill the common accounts list box with the default
		'           accounts to be used for scanning in the event criteria2 based on
		'           account type is the current selection
		LObj_Cn = Nothing
		LObj_Rs = Nothing
		'Set account list properties in customoptions frame
		tvwAccounts.Nodes.Clear()
		'Fill common accounts
		L_ObjReports = New NTFSAuditorManager.Reports()
		L_ObjReports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
		StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name
		'UPGRADE_WARNING: Couldn't resolve default property of object L_ObjReports.GetCriteria2(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Lstr_CriteriaList = VB6.CopyArray(L_ObjReports.GetCriteria2)
		'UPGRADE_NOTE: Converted instruction may not result in same behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="379ACB69-5761-4875-AC3F-EEFB29D77B4D"'
		For Lint_Index = 0 To UBound(Lstr_CriteriaList)
			' The key is the lowercased text, so ValidateInput's duplicate check ignores case.
			' Built-in entries get an empty Tag; saved ones carry NodeTag.
			LvwitmItem = tvwAccounts.Nodes.Add(LCase(Lstr_CriteriaList(Lint_Index)), Lstr_CriteriaList(Lint_Index))
			LvwitmItem.Tag = ""
		Next 
		Erase Lstr_CriteriaList
		
		'Load saved accounts
		LObj_Cn = CreateObject("ADODB.Connection")
		LObj_Rs = CreateObject("ADODB.Recordset")
		DatabaseHelper.OpenConnection(LObj_Cn, StartupHelpers.GObj_DataHandler.DbName("Schedule"))
		LObj_Rs.CursorLocation = 3 'adUseClient
		' Only accounts saved for this report and not bound to a task ([TaskName] null) are
		' loaded.
		DatabaseHelper.OpenRecordSet(LObj_Rs, "Select * from tbltCustomList " & "where [ReportID] = " & DatabaseHelper.Quotes(tvwInput.SelectedNode.Name) & " and  [TaskName] is null", LObj_Cn, DatabaseHelper.CursorType.adOpenDynamic, DatabaseHelper.LockType.adLockPessimistic)
		Do While Not LObj_Rs.EOF
			LvwitmItem = tvwAccounts.Nodes.Add(LCase(LObj_Rs("NodeText").value), LObj_Rs("NodeText").Value)
			LvwitmItem.Tag = LObj_Rs("NodeTag").Value
			LObj_Rs.MoveNext()
		Loop 
		DatabaseHelper.CloseRecordset(LObj_Rs, True)
		DatabaseHelper.CloseConnection(LObj_Cn)
		
		' Needs at least one node from either source, since Item(0) throws on an empty tree. With
		' no built-in entries, the first saved account is the one checked.
		Me.tvwAccounts.Nodes.Item(0).Checked = True
		'UPGRADE_NOTE: Object L_ObjReports may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		L_ObjReports = Nothing
	End Sub
	
	Private Sub UpdateCancelState()
		' *************************************************************
		' Procedure      : UpdateCancelState
		' DateTime       : 5/26/2005 12:57
		' Parameters In  : <None>
		' Returns        : <None>
		' *************************************************************
		
		'Purpose : This proc is used to enable/disable generate button in the event of criteria2 being present.
		
		'if valid account option is present, cmdgenerate report is enabled depending on
		'If frmCriteria2 is not visible generate report is always enabled as criteria1 is always valid
		'If both options of criteria1 and valid options of criteria2 are available then generate
		'button enabled
		cmdCancel.Enabled = _checkedDomainCount > 0
		' With criteria2 shown, both counts must be above zero. With 2 domains and 0 nodes the
		' button stays disabled, while the same counts with criteria2 hidden enable it.
		If tvwCriteria2.Visible Then cmdCancel.Enabled = (_checkedDomainCount > 0) And (_checkedNodeCount > 0)
	End Sub
End Class
End Namespace
