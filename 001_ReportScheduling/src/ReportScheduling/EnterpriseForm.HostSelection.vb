' Fills and reads the tvwEnterprise tree of domains, computer groups and servers for the
' enterprise form, and writes host choices to the report database. The domain buttons refill the
' tree through DatabaseHelper.FillTreeWithDomainsEX, and LoadTaskHostsIntoTree re-checks the hosts
' saved for a task. The validation functions walk the domain nodes and their computers, gathering
' checked servers into a dictionary through CollectSelectedEvalServers and its recursive helpers.
' CopySelectedServersToTree copies checked servers into tvwSelected and, for domain reports, saves
' their short names. A node counts as checked by its Checked property when the tree shows
' checkboxes, and by an image key of "checked" when it does not.
Imports NTFSAuditorCommon
Imports NTFSAuditorManager.Enums
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class EnterpriseForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' For each report node in tvwReports, this replaces that report's schedule row: the old row
	''' with the same STab is deleted before the new one is added, so one row per report remains.
	''' </summary>
	Private Sub ApplyScanProfileToSelectedReports2(ByRef tvwReports As Object, ByRef htype As NTFSAuditorCommon.mVariables.ReportHostInputOptionEnum, ByRef Hstring As String, _
							ByRef stringHostOption As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)
		' Any failure jumps to Error_Handler, which logs it and resumes at Error_Handler_Exit, so
		' the recordset and connection are still closed.
		On Error GoTo Error_Handler
		' Purpose   : This function copies selected scan profile to search reports   '
		
		Dim intLoop As Short
		
		Dim objAdoCon As Object = Nothing
		Dim objAdoRS As Object = Nothing
		
		Dim strFrom As String
		Dim strReportName As String = String.Empty
		Dim blnConnect As Boolean
		
		' One connection serves the whole loop; if it cannot be opened, nothing is written and
		' only the cleanup runs.
		blnConnect = DatabaseHelper.OpenDBConnectionEx(objAdoCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
		
		If blnConnect Then
			' The prefix from GetTableResName is placed before tblSchedules in both the delete and
			' the select.
			strReportName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
			For intLoop = 0 To (tvwReports.Nodes.Count - 1) Step 1
				' Each report node's Name is used as its STab key.
				strFrom = tvwReports.Nodes(intLoop).Name
				objAdoCon.Execute("Delete from [" & strReportName & "tblSchedules] where [STab] = " & NTFSAuditorCommon.mGlob.Quotes(strFrom), , adExecuteNoRecords)
				
				' SetReportHostInputOption receives the same htype, Hstring and profile type for
				' this report before its schedule row is written.
				DatabaseHelper.SetReportHostInputOption(strFrom, Nothing, True, htype, Hstring, stringHostOption)
				' WHERE 1=2 matches no rows, which gives an empty recordset with the table's
				' columns to AddNew into.
				If mGlob.OpenRecordsetEx(objAdoCon, objAdoRS, "SELECT * FROM [" & strReportName & "tblSchedules]" & " WHERE 1=2") Then
					objAdoRS.AddNew()
					objAdoRS("Src Name") = Hstring
					Dim reportLevel As String
					' RLevel is the STab text before the first hyphen. For 'Perm-Users' the hyphen
					' is at position 5, so Mid takes 4 characters and gives 'Perm'; with no hyphen
					' the whole name is used.
					If strFrom.Contains("-") Then
						reportLevel = Mid(strFrom, 1, (InStr(strFrom, "-") - 1))
					Else
						reportLevel = strFrom
					End If
					objAdoRS("RLevel") = reportLevel
					objAdoRS("STab") = strFrom
					objAdoRS("Host Input Option") = htype
					objAdoRS.Update()
					' The recordset is closed on each pass so the same variable can be reopened
					' for the next report.
					objAdoRS.Close()
				End If
			Next
		End If
		
Error_Handler_Exit: 
		
		' Reached after both success and error, so whatever was opened gets closed.
		DatabaseHelper.CloseDBConnectionEx(objAdoRS)
		DatabaseHelper.CloseDBConnectionEx(objAdoCon)
		
Exit Sub
		
Error_Handler: 
		WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "ApplyScanProfileToSelectedReportsSQL")
		Resume Error_Handler_Exit
	End Sub
	
	''' <summary>
	''' Reads each tblHostsListForObjectEnum row saved for strReportType. For each non-empty Host
	''' Name it toggles the matching tvwEnterprise node and replays a click on it. Because of On
	''' Error Resume Next, a failing statement, such as a host with no matching node, moves on to
	''' the next statement instead of stopping the method.
	''' </summary>
	Private Sub LoadTaskHostsIntoTree(ByRef CurrentItem As Object, ByRef strReportType As String)
		
		On Error Resume Next
		
		'// Purpose   : Fills the TreeViews(Selected Node) with corresponding scanning information
		
		Dim blnOpenConnection As Boolean
		
		Dim objAdoCon As Object = Nothing
		Dim objAdoRS As Object = Nothing
		
		Dim ChildNode As Windows.Forms.TreeNode = Nothing
		Dim blnEndOfRecordse As Boolean = False
		
		Dim strSqlCmd As String
		
		Dim strReportName As String = String.Empty
		
		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
		
		' Locks redrawing of the form while nodes change; the lock is released by
		' LockWindowUpdate(0) at the end.
		DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)
		
		' An MDB back end uses a plain ADODB connection with no table prefix; the SQL back end
		' uses the prefixed table name from GetTableResName.
		If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			objAdoCon = CreateObject("ADODB.Connection")
			blnOpenConnection = NTFSAuditorCommon.mGlob.OpenConnection(objAdoCon, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
		Else
			blnOpenConnection = DatabaseHelper.OpenDBConnectionEx(objAdoCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
			strReportName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
		End If
		
		If blnOpenConnection Then
			strSqlCmd = "Select * from [" & strReportName & "tblHostsListForObjectEnum] " & "where [TaskName] = " & (NTFSAuditorCommon.mGlob.Quotes(strReportType))
			
			If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				objAdoRS = CreateObject("ADODB.Recordset")
				blnEndOfRecordse = NTFSAuditorCommon.mGlob.OpenRecordSet(objAdoRS, strSqlCmd, objAdoCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
			Else
				blnEndOfRecordse = mGlob.OpenRecordsetEx(objAdoCon, objAdoRS, strSqlCmd)
			End If
			
			' The Boolean result of the open call decides whether rows are read; EOF is tested
			' separately below.
			If blnEndOfRecordse = True Then
				_isSyncing = False
				
				If Not objAdoRS.EOF Then
					Do While Not objAdoRS.EOF
						Dim strvalue As String = String.Empty
						strvalue = objAdoRS("Host Name").value.ToString
						
						' DBNull converts to an empty string above, so these two tests skip both
						' blank and null host names.
						If Not IsDBNull(objAdoRS("Host Name").value) And Not String.IsNullOrEmpty(strvalue) Then
							
							If ChildNode IsNot Nothing Then
								ChildNode.ImageKey = "unchecked"
								ChildNode.SelectedImageKey = "unchecked"
							Else
								
								' Adds the host's domain first. With the backslash at position 6,
								' Mid takes characters 2 through 5 of the Host Name.
								AddNodeEnterprise(Mid(CStr(objAdoRS("Host Name").value), 2, InStr(CStr(objAdoRS("Host Name").value), "\") - 2), False)
							End If
							
							' Find looks up the trimmed Host Name as a node key at all levels, and
							' the IIf flips that node's current Checked value.
							tvwEnterprise.Nodes.Find(Trim(CStr(objAdoRS("Host Name").value)), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(CStr(objAdoRS("Host Name").value)), True)(0).Checked = True, False, True)
							
							' Calls the click handler directly, with no mouse button, so whatever
							' it does for a clicked node also runs for each restored host.
							tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(CStr(objAdoRS("Host Name").value)), True)(0), Windows.Forms.MouseButtons.None, 0, 0, 0))
						End If
						
						objAdoRS.MoveNext()
					Loop
				End If
				If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
					NTFSAuditorCommon.mGlob.CloseRecordset(objAdoRS, True)
				Else
					DatabaseHelper.CloseRecordsetEx(objAdoRS)
				End If
			End If
			If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				NTFSAuditorCommon.mGlob.CloseConnection(objAdoCon)
			Else
				DatabaseHelper.CloseDBConnectionEx(objAdoCon)
			End If
		End If
		
		DatabaseHelper.LockWindowUpdate(0)
		
		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub OnTreeEventNoOp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		
	End Sub
	
	
	Private Sub OnTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
	End Sub
	
	Private Sub OnTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

		
	End Sub
	
	''' <summary>
	''' Refills the tree only when the forest domains were enumerated. AllowDomainSelection chooses
	''' between the 'unchecked' and 'computers' image keys and decides whether cmdOK is the default
	''' button.
	''' </summary>
	Private Sub OnAddForestClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Try
			If (NTFSAuditorCommon.ADConnectionManager.EnumerateDomainsInForest()) Then
				
				If (Me.gobjReportInfo.AllowDomainSelection) Then
					DatabaseHelper.FillTreeWithDomainsEX(Me.tvwEnterprise, Me.gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
					VB6.SetDefault(Me.cmdOK, True)
				Else
					DatabaseHelper.FillTreeWithDomainsEX(Me.tvwEnterprise, Me.gobjReportInfo.LoadOnlyDomain, False, "computers", False)
					VB6.SetDefault(Me.cmdOK, False)
				End If
				
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "tsbmnuAddForest_Click")
		End Try
	End Sub
	
	Private Sub OnPlaceholderClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim HostString As String = String.Empty

	End Sub
	
	Private Sub OnClearDomainProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		DatabaseHelper.ClearDomainProfile(False)
	End Sub
	
	''' <summary>
	''' Does the same refill as adding a forest, but without enumerating the forest first.
	''' </summary>
	Private Sub OnRefreshDomainsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If Me.gobjReportInfo.AllowDomainSelection Then
			DatabaseHelper.FillTreeWithDomainsEX(Me.tvwEnterprise, Me.gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
			VB6.SetDefault(Me.cmdOK, True)
		Else
			DatabaseHelper.FillTreeWithDomainsEX(Me.tvwEnterprise, Me.gobjReportInfo.LoadOnlyDomain, False, "computers", False)
			VB6.SetDefault(Me.cmdOK, False)
		End If
	End Sub
	
	Private Sub OnLoadDomainsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainsButtonControl.Click
		Dim strloadddomainname As String = ""
		Dim blnOFDomainOnly As Boolean = False
		
		
		' Reads the binding options before doing the same refill as the refresh button.
		ADConnectionManager.GetBindingOptions(strloadddomainname, blnOFDomainOnly, Nothing)
		
		
		If Me.gobjReportInfo.AllowDomainSelection Then
			DatabaseHelper.FillTreeWithDomainsEX(Me.tvwEnterprise, Me.gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
			VB6.SetDefault(Me.cmdOK, True)
		Else
			DatabaseHelper.FillTreeWithDomainsEX(Me.tvwEnterprise, Me.gobjReportInfo.LoadOnlyDomain, False, "computers", False)
			VB6.SetDefault(Me.cmdOK, False)
		End If
	End Sub
	
	''' <summary>
	''' Walks each domain node from the start node and checks every checked computer under it with
	''' LookupEvaluationComputerList. For a selected domain, it loads the domain's computers if only
	''' the torch placeholder is present, checks them all, and validates every checked server in
	''' tvwEnterprise through LookupEvaluationListtoSelectedList. Returns True when no check failed;
	''' a null or empty tree or a missing start node leaves the default False.
	''' </summary>
	Public Function EnumerateAndValidateHostSelection_RT(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
		On Error GoTo Error_Handler
		Dim blnIsServerSelected As Boolean = False
		Dim blnCurrentCheckState As Boolean = False
		
		Dim blnIsInvalidComputerSelected As Boolean = False
		
		Dim dictSelectedServers As New Generic.Dictionary(Of String, String)
		
		Dim CurrentNode As TreeNode
		Dim ParentNode As TreeNode
		Dim StrDomainName As String
		Dim strcomputername As String = String.Empty
		If Not objTreeview Is Nothing Then
			
			If objTreeview.Nodes.Count > 0 Then
				
				If blnHasRootNode Then
					' With a root node, the walk starts at the first child of the second top-level
					' node; otherwise it starts at the first top-level node.
					CurrentNode = objTreeview.Nodes(1).FirstNode
				Else
					CurrentNode = objTreeview.Nodes(0)
				End If
				
				If Not CurrentNode Is Nothing Then
					
					Do While Not CurrentNode Is Nothing
						ParentNode = CurrentNode.FirstNode
						' A first child keyed 'torch' marks computers that are not loaded yet, so
						' there is nothing to check. A domain node with no children makes this
						' read fail, which jumps to Error_Handler and returns False.
						If ParentNode.ImageKey <> "torch" Then
							
							Do While Not ParentNode Is Nothing
								blnCurrentCheckState = False
								
								If objTreeview.CheckBoxes Then
									blnCurrentCheckState = ParentNode.Checked
								Else
									blnCurrentCheckState = IIf(ParentNode.ImageKey = "checked", True, False)
								End If
								
								If blnCurrentCheckState = True AndAlso Not ParentNode.Parent Is Nothing Then
									StrDomainName = ParentNode.Parent.Text
									strcomputername = ParentNode.Text
									If Not DatabaseHelper.LookupEvaluationComputerList(strcomputername) Then
										blnIsInvalidComputerSelected = True
										' Exit Do leaves only the inner computer loop; the outer
										' walk goes on, but the flag keeps the result False.
										Exit Do
									End If
								End If
								ParentNode = ParentNode.NextNode
							Loop
						End If
						
						blnIsServerSelected = False
						If objTreeview.CheckBoxes Then
							blnIsServerSelected = CurrentNode.Checked
						Else
							blnIsServerSelected = IIf(CurrentNode.ImageKey = "checked", True, False)
						End If
						
						If blnIsServerSelected Then
							StrDomainName = CurrentNode.Text
							' Computers are loaded with the greencomputer image before
							' SetChildNodes checks them all.
							If CurrentNode.FirstNode.ImageKey = "torch" Then
								DatabaseHelper.FillTreeWithComputersForEnterPrise(Me.tvwEnterprise, CurrentNode, False, "greencomputer", "", True)
							End If
							
							DatabaseHelper.SetChildNodes(CurrentNode, True)
							' dictSelectedServers is not cleared between domains, so each lookup
							' also sees servers collected for earlier domains.
							CollectSelectedEvalServers(Me.tvwEnterprise, dictSelectedServers)
							
							If Not DatabaseHelper.LookupEvaluationListtoSelectedList(dictSelectedServers) Then
								blnIsInvalidComputerSelected = True
								' This Exit Do leaves the domain walk itself.
								Exit Do
							End If
							
						End If
						
						'// Get to next sibling node
						CurrentNode = CurrentNode.NextNode
						
					Loop
					
					EnumerateAndValidateHostSelection_RT = IIf(blnIsInvalidComputerSelected, False, True)
					
				End If
				
			End If
			
		End If
		
Error_Handler_Exit: 
		Exit Function
Error_Handler: 
		' After logging, execution reaches End Function, so the result stays False unless it was
		' already set.
		WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "EnumerateAndValidateHostSelection")
	End Function
	
	''' <summary>
	''' Uses the same walk and start node as EnumerateAndValidateHostSelection_RT, but makes no
	''' lookups. The flag is never set, so the function returns True whenever a start node exists
	''' and no error occurs.
	''' </summary>
	Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
		On Error GoTo Error_Handler
		Dim blnIsServerSelected As Boolean = False
		Dim blnCurrentCheckState As Boolean = False
		
		Dim blnIsInvalidComputerSelected As Boolean = False
		
		Dim dictSelectedServers As New Generic.Dictionary(Of String, String)
		
		Dim CurrentNode As TreeNode
		Dim ParentNode As TreeNode
		Dim StrDomainName As String
		Dim strcomputername As String = String.Empty
		If Not objTreeview Is Nothing Then
			
			If objTreeview.Nodes.Count > 0 Then
				
				If blnHasRootNode Then
					CurrentNode = objTreeview.Nodes(1).FirstNode
				Else
					CurrentNode = objTreeview.Nodes(0)
				End If
				
				If Not CurrentNode Is Nothing Then
					
					Do While Not CurrentNode Is Nothing
						ParentNode = CurrentNode.FirstNode
						If ParentNode.ImageKey <> "torch" Then
							
							Do While Not ParentNode Is Nothing
								blnCurrentCheckState = False
								
								If objTreeview.CheckBoxes Then
									blnCurrentCheckState = ParentNode.Checked
								Else
									blnCurrentCheckState = IIf(ParentNode.ImageKey = "checked", True, False)
								End If
								
								If blnCurrentCheckState = True AndAlso Not ParentNode.Parent Is Nothing Then
									StrDomainName = ParentNode.Parent.Text
									strcomputername = ParentNode.Text
								End If
								ParentNode = ParentNode.NextNode
							Loop
						End If
						
						blnIsServerSelected = False
						If objTreeview.CheckBoxes Then
							blnIsServerSelected = CurrentNode.Checked
						Else
							blnIsServerSelected = IIf(CurrentNode.ImageKey = "checked", True, False)
						End If
						
						If blnIsServerSelected Then
							StrDomainName = CurrentNode.Text
						End If
						
						'// Get to next sibling node
						CurrentNode = CurrentNode.NextNode
						
					Loop
					
					EnumerateAndValidateHostSelection = IIf(blnIsInvalidComputerSelected, False, True)
					
				End If
				
			End If
			
		End If
		
Error_Handler_Exit: 
		Exit Function
Error_Handler: 
		WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "EnumerateAndValidateHostSelection")
	End Function
	
	''' <summary>
	''' Visits every top-level node and its subtree. Each checked node reaches
	''' AddSelecetedPermisisonstoDictionary, some of them twice, and the ContainsKey check keeps one
	''' entry for each. Errors are logged and end the walk.
	''' </summary>
	Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Generic.Dictionary(Of String, String))
		
		Dim CurrentNode As TreeNode
		
		Try
			For Each CurrentNode In tvwItems.Nodes
				If CurrentNode.Checked = True Then
					AddSelecetedPermisisonstoDictionary(CurrentNode, SelectedComputers)
				End If
				
				SearchSubNodes(CurrentNode, SelectedComputers)
			Next CurrentNode
			
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "CollectSelectedEvalServers")
		End Try
	End Sub
	
	''' <summary>
	''' Only nodes whose Tag equals 'server', ignoring case, are added. The key is the node text and
	''' the value is the parent's text, which is empty for a top-level node. A name found under two
	''' domains keeps the first domain.
	''' </summary>
	Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Generic.Dictionary(Of String, String))
		
		Dim strComputerName As String = String.Empty
		Dim nodetype As String = String.Empty
		Dim strDomainName As String = String.Empty
		
		Try
			nodetype = CurrentNode.Tag
			If String.Equals("server", nodetype, StringComparison.InvariantCultureIgnoreCase) Then
				strComputerName = CurrentNode.Text
				If Not CurrentNode.Parent Is Nothing Then
					strDomainName = CurrentNode.Parent.Text
				End If
				If Not SelectedComputers.ContainsKey(strComputerName) Then
					SelectedComputers.Add(strComputerName, strDomainName)
					
				End If
			End If
			
			
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "AddSelecetedPermisisonstoList")
		End Try
	End Sub
	
	
	''' <summary>
	''' Depth-first recursion: a checked child is passed to the add once in its parent's loop and
	''' again at the start of its own call.
	''' </summary>
	Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Generic.Dictionary(Of String, String))
		
		Dim NextNode As TreeNode
		Try
			If PresentNode.Checked = True Then
				AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
			End If
			
			If PresentNode.Nodes.Count > 0 Then
				For Each NextNode In PresentNode.Nodes
					If NextNode.Checked = True Then
						AddSelecetedPermisisonstoDictionary(NextNode, SelectedComputers)
					End If
					
					SearchSubNodes(NextNode, SelectedComputers)
				Next NextNode
			End If
		Catch ex As Exception
			WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmEnterprise", "SearchSubNodes")
		End Try
		
	End Sub
	
	''' <summary>
	''' Walks the computers under each child of ClickedNode (Active Directory mode's "Domain
	''' Controllers" / "Servers/Workstations"), copying checked servers into tvwSelected and gathering
	''' their short names.
	''' </summary>
	Private Sub CopySelectedServersToTree(ByRef ClickedNode As TreeNode, ByRef NoUseCollection As Boolean)
		' Set after the first checked server in a group when only one server per group is copied.
		Dim blnIsGreenCmputerSelected As Boolean = False
		Dim ChildNode As TreeNode
		Dim MainNode As TreeNode
		
		Dim colNodeName As Collection = New Collection
		For Each MainNode In ClickedNode.Nodes
			
			'// Loop through nodes
			ChildNode = MainNode.FirstNode
			blnIsGreenCmputerSelected = False
			
			Do While Not ChildNode Is Nothing
				'// Check if node is selected
				If ChildNode.Checked = True Then
					' Set for any checked child, whether or not it is a server.
					_anyNodeChecked = True
					' For a domain report with NoUseCollection, only the first checked server of
					' each group goes to tvwSelected; in every other case each checked server
					' does.
					If (Me.gobjReportInfo.IsDomainReport And NoUseCollection) Then
						If Not blnIsGreenCmputerSelected Then
							If ChildNode.Tag = "server" Then
								tvwSelected.Nodes.Add(ChildNode.Name, ChildNode.Text)
								blnIsGreenCmputerSelected = True
							End If
						End If
					Else
						If ChildNode.Tag = "server" Then
							tvwSelected.Nodes.Add(ChildNode.Name, ChildNode.Text)
						End If
					End If
					If ChildNode.Tag = "server" Then
						' The short name is the Name after its first backslash, so 'ACME\PC1'
						' gives 'PC1'. With no backslash InStr returns 0 and the whole Name is
						' kept. Using the name as the collection key blocks duplicates across
						' groups.
						If Not colNodeName.Contains(Mid(ChildNode.Name, InStr(ChildNode.Name, "\") + 1)) Then
							colNodeName.Add(Mid(ChildNode.Name, InStr(ChildNode.Name, "\") + 1), Mid(ChildNode.Name, InStr(ChildNode.Name, "\") + 1))
						End If
					End If
				End If
				'// Get next child node
				ChildNode = ChildNode.NextNode
			Loop
		Next MainNode
		
		' Saves the short names and sets the domain's child scan options in tvwApplyToReports only
		' for domain reports with NoUseCollection and at least one collected server.
		If (NoUseCollection And Me.gobjReportInfo.IsDomainReport And colNodeName.Count > 0) Then
			SaveDomainHostList(ClickedNode.Text, colNodeName)
			SetDomainChildScanOptions(Me.tvwApplyToReports, ClickedNode.Text, 1)
		End If
	End Sub
End Class
End Namespace
