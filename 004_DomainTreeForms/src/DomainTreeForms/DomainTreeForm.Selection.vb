' Handles the scan-option and scan-profile controls of the domain tree dialog and turns the
' checked nodes of a tree into the flat list in tvwSelected. CollectSelectedNodes walks the
' top-level nodes and hands partly checked ones to AddCheckedChildNodes. Both fill tvwSelected and
' set the _domainChecked and _hostChecked flags. For domain reports, the checked hosts of a domain
' are stored through RemoveDomainHostRecords, and scan options are then set for each report in
' tvwApplyToReports by ApplyScanOptionToNodes. A profile combo item whose item data is -1 disables
' OK and Edit.
Imports NTFSAuditorManager
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support
Imports NTFSAuditorCommon
Imports NTFSAuditorDomainScanner


Namespace DomainTreeForms
Partial Public Class DomainTreeForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Children are matched on Text, not Name. The loop does not stop at the first match, so each
	''' "Domains-Trust" child raises its own message box, and any match makes the result False.
	''' </summary>
	Private Function CanApplyProfileToNodes(ByRef objNode As Object, ByRef ShowMessage As Boolean) As Boolean
		Dim iCounter As Short
		Dim flgReturn As Boolean
		
		flgReturn = True
		
		' With ShowMessage False no report is checked and the function returns True.
		If Not ShowMessage Then Return flgReturn
		
		For iCounter = 0 To objNode.Nodes.Count - 1
			
			If objNode.Nodes(iCounter).text = "Domains-Trust" Then
				MsgBox("A Scan Profile cannot be applied to " & Quotes(objNode.Nodes(iCounter).Text) & " report.", MsgBoxStyle.Information, "NTFS Security Auditor")
				flgReturn = False
			End If
			
		Next 
		
		CanApplyProfileToNodes = flgReturn
		
	End Function
	
	''' <summary>
	''' With option 0 only OK is touched and Edit keeps its state. With option 1 and an empty combo,
	''' neither button changes.
	''' </summary>
	Private Sub UpdateButtonStates()
		
		If optScanOption0.Checked = True Then
			cmdOK.Enabled = True
			Exit Sub
		End If
		
		If optScanOption1.Checked = True Then
			If cboScanProfiles.Items.Count > 0 Then
				' OrElse keeps GetItemData from being called with index -1 when nothing is
				' selected.
				If cboScanProfiles.SelectedIndex < 0 OrElse VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1 Then
					cmdOK.Enabled = False
					cmdEditProfile.Enabled = False
				Else
					cmdOK.Enabled = True
					cmdEditProfile.Enabled = True
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' The dialog opens only for a real profile, one whose item data is not -1. The key handed over
	''' is the item's string, in edit-existing mode.
	''' </summary>
	Private Sub EditScanProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
		
		Dim lngScanProfileKeyID As String
		Dim strScanProfileName As String
		lngScanProfileKeyID = ""
		strScanProfileName = ""
		
		If cboScanProfiles.Items.Count > 0 Then
			If cboScanProfiles.SelectedIndex >= 0 Then
				If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
					lngScanProfileKeyID = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
					Call InvokeScanProfileDialog(cboScanProfiles, lngScanProfileKeyID, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting, strScanProfileName, CurrentPathNew("", True), CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
				End If
			End If
		End If
		
		' Focus goes back to the button only when it can take it, since a hidden or disabled
		' control cannot.
		If cmdEditProfile.Enabled And cmdEditProfile.Visible Then
			cmdEditProfile.Focus()
		End If
	End Sub
	
	''' <summary>
	''' The dialog always opens in create-new mode. The selected profile's string is passed when one
	''' is selected, otherwise an empty string.
	''' </summary>
	Private Sub AddScanProfile(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
		
		Dim lngScanProfileKeyID As String
		Dim strScanProfileName As String
		lngScanProfileKeyID = ""
		strScanProfileName = ""
		
		If cboScanProfiles.Items.Count > 0 Then
			If cboScanProfiles.SelectedIndex >= 0 Then
				If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
					lngScanProfileKeyID = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
				End If
			End If
		End If
		
		Call InvokeScanProfileDialog(cboScanProfiles, lngScanProfileKeyID, ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew, strScanProfileName, CurrentPathNew("", True), CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), 1)
		
	End Sub
	
	Private Sub LayoutEnterpriseTree(ByVal blnSchedMode As Boolean, ByVal BlnNoLinkReturnSelected As Boolean)
		
		' The option row is hidden and the tree is stretched into the freed space. The sizes are
		' worked in twips with 100-twip margins, e.g. separator top 4000 and tree top 500 give
		' height 4000 - (500 + 100) = 3400.
		If BlnNoLinkReturnSelected = False Then
			
			optScanOption0.Visible = False
			optScanOption1.Visible = False
			cboScanProfiles.Visible = False
			cmdNewProfile.Visible = False
			cmdEditProfile.Visible = False
			
			tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
			' Hidden controls keep their Top, so the option's position still serves as the anchor.
			tvwEnterprise.Top = optScanOption0.Top ' Start at the options position
			tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
			tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
			
		End If
		
	End Sub
	
	Private Sub ApplyReportLayout(ByVal blnSchedMode As Boolean, ByVal BlnNoLinkReturnSelected As Boolean, ByVal BlnCheckCurrentStep As Boolean)
		
		' Only outside operation mode, for the four listed reports at step 2, is the option row
		' swapped for addstrip with the tree placed below it.
		If BlnCheckCurrentStep = True Then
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
						
						tvwEnterprise.Top = addstrip.Bottom ' Start at the options position
						tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
						' Width leaves 100 twips on each side, e.g. client width 6000 and left 100
						' give 6000 - (100 + 100) = 5800.
						tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))
						
					End If
				End If
			End If
		End If
		
		' Search reports hide Apply To whatever BlnCheckCurrentStep is.
		If gobjReportInfo.IsSearchReport = True Then
			cmdApplyTo.Visible = False
		End If
		
	End Sub
	
	Private Sub OnScanProfileChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged
		
		UpdateButtonStates()
		
	End Sub
	
	Private Sub OnCancelClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
		
	End Sub
	
	''' <summary>
	''' Only the first node and its NextNode siblings are visited, and deeper levels go to
	''' AddCheckedChildNodes. tvwSelected is cleared first, so each call rebuilds it from scratch.
	''' </summary>
	Private Sub CollectSelectedNodes(ByRef objTreeView As Object, ByRef ContainsDomains As Boolean)
		
		Dim objTemNode As TreeNode
		
		tvwSelected.Nodes.Clear()
		
		objTemNode = objTreeView.Nodes(0)
		
		If gobjReportInfo.IsDomainReport = True Then
			
			Do While Not objTemNode Is Nothing
				
				' A checked domain is added as a whole with parent-level (0) scan options. An
				' unchecked one contributes its individually checked hosts instead.
				If ContainsDomains = True Then
					
					If objTemNode.Checked = True Then
						_domainChecked = True
						tvwSelected.Nodes.Add(objTemNode.Name, objTemNode.Text)
						Call ApplyScanOptionToNodes(tvwApplyToReports, objTemNode.Text, 0)
					Else
						Call AddCheckedChildNodes(objTemNode, ContainsDomains)
					End If
					
				Else
					If objTemNode.Checked = True Then
						tvwSelected.Nodes.Add(objTemNode.Name, objTemNode.Text)
					End If
				End If
				
				objTemNode = objTemNode.NextNode
			Loop 
		Else
			If gobjReportInfo.MaximumServerSelection = -1 Then
				
				Do While Not objTemNode Is Nothing
					If objTemNode.Checked = True Then
						
						If objTemNode.GetNodeCount(False) > 0 Then
							
							' A checked node whose first child bears the "torch" image is filled
							' through FillTreeWithComputersEX and its children get its check
							' state, so AddCheckedChildNodes then finds them checked.
							If objTemNode.FirstNode.ImageKey = "torch" Then
								
								Call FillTreeWithComputersEX(tvwEnterprise, objTemNode, False, "unchecked", "", True)
								Call SetChildNodes(objTemNode, objTemNode.Checked)
							End If
							
						End If
						
						Call AddCheckedChildNodes(objTemNode, ContainsDomains)
					Else
						If objTemNode.GetNodeCount(False) > 0 Then
							
							' An unchecked node whose first child is "torch" is skipped, since
							' none of its children can be checked yet.
							If objTemNode.FirstNode.ImageKey <> "torch" Then
								
								Call AddCheckedChildNodes(objTemNode, ContainsDomains)
								
							End If
							
						End If
					End If
					
					objTemNode = objTemNode.NextNode
				Loop 
			Else
				' With a limited server selection only the enterprise tree's SelectedNode is
				' taken, so one must be selected.
				tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
			End If
			
		End If
		
	End Sub
	
	''' <summary>
	''' Every report node of objDomainNode except "Domains-Trust", matched here by Name, gets the
	''' option for the domain. ParentorChild is 0 when a whole domain is checked and 1 when single
	''' hosts are.
	''' </summary>
	Private Sub ApplyScanOptionToNodes(ByRef objDomainNode As Object, ByRef strDomainName As String, ByRef ParentorChild As Short)
		Dim iCounter As Short
		Dim strNodeName As String
		
		For iCounter = 0 To objDomainNode.Nodes.Count - 1
			
			strNodeName = objDomainNode.Nodes(iCounter).Name
			
			If Not strNodeName = "Domains-Trust" Then
				Call SetDomainScanOption(strDomainName, ParentorChild, strNodeName, "", True)
			End If
			
		Next 
		
	End Sub
	
	Private Sub AddCheckedChildNodes(ByRef objTreeNode As TreeNode, ByRef ContainsDomains As Boolean)
		
		Dim itemcount As Boolean
		Dim objItem As TreeNode
		Dim colDomains As New Collection
		
		' Items are read from the children of the first child, so objTreeNode must have at least
		' one child or Nodes(0) fails.
		objItem = objTreeNode.Nodes(0).FirstNode
		itemcount = False
		
		Do While Not objItem Is Nothing
			
			If objItem.Checked = True Then
				_hostChecked = True
				' In domain mode only the first checked host goes into tvwSelected, though every
				' checked host is collected below.
				If gobjReportInfo.IsDomainReport = True And ContainsDomains = True Then
					If itemcount = False Then
						
						tvwSelected.Nodes.Add(objItem.Name, objItem.Text)
						itemcount = True
					End If
				Else
					tvwSelected.Nodes.Add(objItem.Name, objItem.Text)
					
				End If
				
				' The host part after the first backslash is kept, e.g. "DOM\PC01" gives "PC01".
				' With no backslash InStr is 0 and the whole name is kept.
				colDomains.Add(Mid(objItem.Name, InStr(objItem.Name, "\") + 1))
			End If
			
			objItem = objItem.NextNode
		Loop 
		
		' Hosts are stored and child-level options applied only when at least one host was
		' checked.
		If ContainsDomains = True And gobjReportInfo.IsDomainReport = True Then
			If colDomains.Count > 0 Then
				Call RemoveDomainHostRecords(objTreeNode.Text, colDomains)
				Call ApplyScanOptionToNodes(tvwApplyToReports, objTreeNode.Text, 1)
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' All rows of the domain are deleted first, then one row is inserted for each host in the
	''' collection, which is emptied on the way. With neither backend matched, nothing is done.
	''' </summary>
	Private Sub RemoveDomainHostRecords(ByRef strDomainName As String, ByRef colDomainHosts As Collection)
		
		
		Dim blnOpenSuccess As Boolean
		Dim rsDomProp As Object
		Dim cnDomProp As Object
		Dim blnOpenRs As Boolean
		Dim strDBName As String
		Dim cmdDelete As Object
		
		rsDomProp = Nothing
		cnDomProp = Nothing
		blnOpenSuccess = False
		blnOpenRs = False
		strDBName = String.Empty
		
		If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			
			cnDomProp = CreateObject("ADODB.Connection")
			blnOpenSuccess = OpenConnection(cnDomProp, _dataHandler.DbName("TempScheduleInfo"))
			
			If blnOpenSuccess = True Then
				rsDomProp = CreateObject("ADODB.Recordset")
				' "where 1=2" opens an empty recordset that is used only for AddNew.
				blnOpenRs = OpenRecordSet(rsDomProp, "Select * from tblDomainSummaryHostsList where 1=2", cnDomProp, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
			End If
			
		ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
			
			blnOpenSuccess = OpenDBConnectionEx(cnDomProp, _dataHandler.SingleSQLDbName("TempScheduleInfo"))
			' On SQL the table name gets a resource prefix. On MDB strDBName stays empty and the
			' plain table name is used.
			strDBName = _dataHandler.GetTableResName("TempScheduleInfo")
			
			If blnOpenSuccess = True Then
				blnOpenRs = OpenRecordsetEx(cnDomProp, rsDomProp, "Select * from [" & strDBName & "tblDomainSummaryHostsList] where 1=2")
			End If
			
		End If
		
		If blnOpenSuccess = True Then
			
			cmdDelete = CreateObject("ADODB.Command")
			cmdDelete.ActiveConnection = cnDomProp
			cmdDelete.CommandText = "Delete from [" & strDBName & "tblDomainSummaryHostsList] where [Domain Name] = ?"
			' 202 and 1 are ADO's adVarWChar and adParamInput. The size is kept at least 1 so an
			' empty name still gives a valid length.
			cmdDelete.Parameters.Append(cmdDelete.CreateParameter("DomainName", 202, 1, Math.Max(1, Len(strDomainName)), If(strDomainName, String.Empty)))
			cmdDelete.Execute(, , adExecuteNoRecords)
			cmdDelete = Nothing
			
			If blnOpenRs = True Then
				' Collection is 1-based, so item 1 is written and removed each pass until none
				' remain.
				Do While Not colDomainHosts.Count = 0
					rsDomProp.AddNew()
					rsDomProp("Domain Name") = strDomainName
					rsDomProp("Host Name") = colDomainHosts.Item(1)
					rsDomProp.Update()
					colDomainHosts.Remove(1)
				Loop 
				
				' Each object is closed by the helper that matches the backend it was opened with.
				If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
					CloseRecordset(rsDomProp, True)
				Else
					CloseRecordsetEx(rsDomProp)
				End If
			End If
			
			If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				CloseConnection(cnDomProp)
			Else
				CloseDBConnectionEx(cnDomProp)
			End If
		End If
		
	End Sub
	
End Class
End Namespace
