' Stores one compacted permission row per user or group and folder for the built-in search
' reports. The row goes either into the PowerSearch.dat MDB database through ADO-style recordset
' calls, or into a SQL back end through a bulk insert built by helper methods.
' StoreSearchCompactedPermissions joins each incoming permission list into a newline-separated
' block. It then picks which blocks fill which columns from InheritanceType and InheritedOnly. Two
' search routines look up a saved permission string by SID plus an Allow or Deny key, compare it
' through SearchForEqualityPermissions, and pass each equal or extra permission to StoreReport.
Imports Microsoft.VisualBasic.Compatibility

Imports NTFSAuditorCommon


Partial Public Class BuiltinReports

#Region "Module Level Constants"
	'---------------------------------------

#End Region

#Region " Private Methods "

	''' <summary>
	''' Builds six text blocks from the permission lists and writes one record for this user, SID
	''' and folder when any list has entries. The ByRef name and path arguments are only read here,
	''' never assigned. Every failure is logged and swallowed, so callers get no signal that the row
	''' was not written.
	''' </summary>
	Private Sub StoreSearchCompactedPermissions(ByVal strCurrentUser As String, ByRef strSharedFolderName As String, ByRef strSharedFileFolderName As String, ByRef strFolderPath As String, ByVal strServerName As String, ByVal Permissions As List(Of String), ByVal SpecialPermissions As List(Of String), ByVal InheritedOnlyDiffPermissions As List(Of String), ByVal SpecialInheritedOnlyDiffPermissions As List(Of String), ByVal CurrentSID As String, ByVal AccessControlType As String, ByVal Inherited As String, ByVal InheritanceAppliesTo As String, ByVal InheritanceType As String, ByVal InheritedPermissions As List(Of String), ByVal InheritedSpecialPermissions As List(Of String), ByVal InheritedOnly As Boolean)
		' Late-bound connection and recordset objects, opened and closed through mGlob helpers
		' only in the MDB branch.
		Dim mPRS As Object = Nothing
		Dim mRS As Object = Nothing
		Dim bPRSCreated As Boolean = False
		Dim bIsPRSOpen As Boolean = False
		Dim StrSql As String = String.Empty
		Dim strConnictve As String = String.Empty

		Dim bAddStoreRecord As Boolean = False

		' Base blocks come from Permissions and SpecialPermissions; they fill the Permissions and
		' Additional Permissions columns when InheritedOnly is True, and the Special columns
		' otherwise.
		Dim sbBase_NI_Perms As New System.Text.StringBuilder()
		Dim sbBase_NI_AddionalPerms As New System.Text.StringBuilder()

		'Actual Permissions
		Dim sbNI_Perms As New System.Text.StringBuilder()
		' Blocks built from InheritedOnlyDiffPermissions and InheritedPermissions, used when the
		' entry is not of the NOTINHERITED type.
		Dim sbNI_AddionalPerms As New System.Text.StringBuilder()

		' Blocks built from SpecialInheritedOnlyDiffPermissions and InheritedSpecialPermissions,
		' used when the entry is of the NOTINHERITED type.
		Dim sbNI_SPerms As New System.Text.StringBuilder()
		Dim sbNI_AddionalSPerms As New System.Text.StringBuilder()

		Try

			' The additional block is filled only when ExactPermissions is False; otherwise it
			' stays empty and its column receives an empty string.
			If ExactPermissions = False Then
				'Do additional permissions
				For Each strDisplay As String In SpecialPermissions
					' Both branches append the same way, so every item ends with a newline, the
					' last included: {"Read", "Write"} becomes "Read", newline, "Write", newline.
					If String.IsNullOrEmpty(sbBase_NI_AddionalPerms.ToString) = False Then
						sbBase_NI_AddionalPerms.Append(strDisplay).Append(vbNewLine)
					Else
						sbBase_NI_AddionalPerms.Append(strDisplay).Append(vbNewLine)
					End If
				Next
			End If

			' Permissions always feeds the base block, whatever ExactPermissions is.
			For Each strDisplay As String In Permissions
				If String.IsNullOrEmpty(sbBase_NI_Perms.ToString) = False Then
					sbBase_NI_Perms.Append(strDisplay).Append(vbNewLine)
				Else
					sbBase_NI_Perms.Append(strDisplay).Append(vbNewLine)
				End If
			Next

			For Each strDisplay As String In InheritedOnlyDiffPermissions

				If String.IsNullOrEmpty(sbNI_Perms.ToString) = False Then
					sbNI_Perms.Append(strDisplay).Append(vbNewLine)
				Else
					sbNI_Perms.Append(strDisplay).Append(vbNewLine)
				End If
			Next

			For Each strDisplay As String In InheritedPermissions
				If String.IsNullOrEmpty(sbNI_AddionalPerms.ToString) = False Then
					sbNI_AddionalPerms.Append(strDisplay).Append(vbNewLine)
				Else
					sbNI_AddionalPerms.Append(strDisplay).Append(vbNewLine)
				End If
			Next

			For Each strDisplay As String In SpecialInheritedOnlyDiffPermissions
				If String.IsNullOrEmpty(sbNI_SPerms.ToString) = False Then
					sbNI_SPerms.Append(strDisplay).Append(vbNewLine)
				Else
					sbNI_SPerms.Append(strDisplay).Append(vbNewLine)
				End If
			Next

			For Each strDisplay As String In InheritedSpecialPermissions
				If String.IsNullOrEmpty(sbNI_AddionalSPerms.ToString) = False Then
					sbNI_AddionalSPerms.Append(strDisplay).Append(vbNewLine)
				Else
					sbNI_AddionalSPerms.Append(strDisplay).Append(vbNewLine)
				End If
			Next

			' A record is stored only if at least one of the six lists has an entry. A list passed
			' as Nothing throws at its For Each above and ends in the Catch, so nothing is stored.
			If (Permissions.Count > 0 OrElse SpecialPermissions.Count > 0 OrElse InheritedOnlyDiffPermissions.Count > 0 OrElse SpecialInheritedOnlyDiffPermissions.Count > 0) Or _
			   (InheritedSpecialPermissions.Count > 0) OrElse InheritedPermissions.Count > 0 Then
				If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
					' bPRSCreated tells whether the connection to the PowerSearch.dat file,
					' located through CurrentPath, was opened.
					bPRSCreated = mGlob.OpenConnection(mPRS, CurrentPath("PowerSearch.dat"))

					' Converts the UNC folder path into the share-based form written to
					' SecFolder/FilePath. The SQL branch below receives strFolderPath unconverted.
					GetSharePathFromUNCPathForStoring(strFolderPath, strConnictve)

					If bPRSCreated = True Then

						' The condition 1=2 matches no rows, so the recordset carries only the
						' table layout needed for AddNew and reads no stored data.
						StrSql = "SELECT * FROM  " & strSecurityTableName & " Where 1=2"
						bIsPRSOpen = mGlob.OpenRecordSet(mRS, StrSql, mPRS, modGlobal.CursorTypeEnum.adOpenForwardOnly, modGlobal.LockTypeEnum.adLockOptimistic, modGlobal.CursorLocationEnum.adUseServer)

						If bIsPRSOpen = True Then

							' AddNew starts a pending row; the field assignments below stay
							' uncommitted until Update.
							Call mRS.AddNew()

							mRS("TaskName") = ReportName
							mRS("Host Name") = strServerName
							mRS("SecShareName") = strSharedFolderName
							mRS("SecFolder/FileName") = strSharedFileFolderName
							mRS("SecFolder/FilePath") = strConnictve
							mRS("User/Group Name") = strCurrentUser

							' Column choice, traced: NOTINHERITED with InheritedOnly False gives
							' the special inherited-only-diff block as Permissions and the
							' inherited special block as Extra Permissions.
							If String.Equals(InheritanceType, NOTINHERITED, StringComparison.InvariantCultureIgnoreCase) = True Then
								If InheritedOnly = False Then
									mRS("Permissions") = sbNI_SPerms.ToString()
									mRS("Extra Permissions") = sbNI_AddionalSPerms.ToString()
								Else
									' With InheritedOnly True, the NOTINHERITED test makes no
									' difference: both branches write the base blocks into
									' Permissions and Additional Permissions.
									mRS("Permissions") = sbBase_NI_Perms.ToString()
									mRS("Additional Permissions") = sbBase_NI_AddionalPerms.ToString()
								End If
							Else
								' Other inheritance types with InheritedOnly False use the
								' inherited-only-diff block as Permissions and the inherited block
								' as Extra Permissions.
								If InheritedOnly = False Then
									mRS("Permissions") = sbNI_Perms.ToString()
									mRS("Extra Permissions") = sbNI_AddionalPerms.ToString()
								Else
									mRS("Permissions") = sbBase_NI_Perms.ToString()
									mRS("Additional Permissions") = sbBase_NI_AddionalPerms.ToString()
								End If
							End If

							' The Special columns are written only when InheritedOnly is False,
							' and they receive the base blocks. With InheritedOnly True, the base
							' blocks went into Permissions and Additional Permissions instead.
							If InheritedOnly = False Then
								mRS("Special Permissions") = sbBase_NI_Perms.ToString()
								mRS("Special Extra Permissions") = sbBase_NI_AddionalPerms.ToString()
							End If

							mRS("SID") = CurrentSID

							mRS("Access Control Type") = AccessControlType
							mRS("Inherited") = Inherited
							mRS("Object Type") = InheritanceAppliesTo

							' The legacy Err object is checked here. When it holds an error, the
							' pending row is cancelled and the error number and text are logged
							' under the Storedata tag.
							If Err.Number <> 0 Then
								bAddStoreRecord = False
								mRS.CancelUpdate()
								NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchCompactedPermissions-Storedata")
							End If
							mRS.Update()
							bAddStoreRecord = True

						End If
						' The recordset is closed even when opening it failed, and the connection
						' is closed even when it was never created, leaving each case to the mGlob
						' helpers.
						mGlob.CloseRecordset(mRS, True)
					End If
					Call mGlob.CloseConnection(mPRS)

				ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.SQL Then
					' Receives the statements that CreateFolderSearchBulkInsertQuery builds for
					' this entry.
					Dim lstReports As New List(Of String)

					Dim strNIPerms As String = String.Empty
					Dim strNISPerms As String = String.Empty

					' Chooses the same blocks as the MDB branch does with InheritedOnly False.
					' InheritedOnly is passed on, so the helper decides how the base blocks are
					' used.
					If String.Equals(InheritanceType, NOTINHERITED, StringComparison.InvariantCultureIgnoreCase) = True Then
						strNIPerms = sbNI_SPerms.ToString()
						strNISPerms = sbNI_AddionalSPerms.ToString()
					Else
						strNIPerms = sbNI_Perms.ToString()
						strNISPerms = sbNI_AddionalPerms.ToString()
					End If

					' Argument order matters: the base blocks come before CurrentSID, and the
					' chosen inherited blocks come around InheritanceType, after lstReports.
					CreateFolderSearchBulkInsertQuery(strSecurityTableName, strServerName, strSharedFolderName, strSharedFileFolderName, strFolderPath, strCurrentUser, sbBase_NI_Perms.ToString(), sbBase_NI_AddionalPerms.ToString(), CurrentSID, AccessControlType, Inherited, InheritanceAppliesTo, lstReports, strNIPerms, InheritanceType, strNISPerms, InheritedOnly)

					Dim strReport As String = String.Empty
					' All gathered statements are joined with semicolons into one batch, so two
					' entries "A" and "B" give "A;B". Nothing is sent when the list is empty.
					If lstReports.Count > 0 Then
						strReport = String.Join(";", lstReports.ToArray)
						InsertSearchBulkFolderSecuritySQL(strSecurityTableName, strReport)
					End If


				End If
			End If

		Catch ex As Exception
			' VB fills the Err object from the caught exception, so its number and description
			' describe the exception that ended the method.
			NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchCompactedPermissions")
		End Try

	End Sub

#If False Then ' _BACK copy of SearchForAdvancedPermissions; left out: BC30451 'StoreReport' is not declared
	''' <summary>
	''' Looks up the permission string saved for this SID and inheritance type and stores one report
	''' row for each matching permission and, when not exact, each extra one. Every row is flagged
	''' YES.
	''' </summary>
	Public Function SearchForAdvancedPermissions_BACK(ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String) As Boolean
		Dim lstEqual As New List(Of String)
		Dim lstExtraPermissions As New List(Of String)
		Dim strPermsSearch As String = String.Empty

		Try

			' Only ALLOW_ONLY and DENY_ONLY are handled. Any other InheritanceType matches no case
			' and stores nothing.
			Select Case InheritanceType
				Case BuiltinReports.ALLOW_ONLY
					' The key is the SID followed by the ALLOW constant. A missing key or an empty
					' saved string skips the comparison entirely.
					If HoldingAdvancePerms.ContainsKey((strCurrentSID & BuiltinReports.ALLOW)) = True Then
						HoldingAdvancePerms.TryGetValue((strCurrentSID & BuiltinReports.ALLOW), strPermsSearch)
						If String.IsNullOrEmpty(strPermsSearch) = False Then
							'Search permissions with Context to Allow except search string for same inheritance type
							Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermsSearch, lstEqual, lstExtraPermissions)
							' lstEqual and lstExtraPermissions are filled by
							' SearchForEqualityPermissions, which compares the saved string
							' against AdvancedPermissions for this SID.
							If (lstEqual.Count > 0) Then
								For Each strDisplay As String In lstEqual
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ItemObejectType)
								Next
							End If

							' Extra permissions are reported only when ExactPermissions is False.
							' And evaluates both sides, which is harmless here.
							If (lstExtraPermissions.Count > 0) And (ExactPermissions = False) Then
								For Each strDisplay As String In lstExtraPermissions
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ItemObejectType)
								Next
							End If
						End If
					End If

				' Same flow as the Allow case, keyed by the DENY constant and stored under
				' DENY_ONLY.
				Case BuiltinReports.DENY_ONLY
					If HoldingAdvancePerms.ContainsKey((strCurrentSID & BuiltinReports.DENY)) = True Then
						HoldingAdvancePerms.TryGetValue((strCurrentSID & BuiltinReports.DENY), strPermsSearch)
						If String.IsNullOrEmpty(strPermsSearch) = False Then
							'Search permissions with Context to Deny except search string for same inheritance type
							Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermsSearch, lstEqual, lstExtraPermissions)
							If (lstEqual.Count > 0) Then
								For Each strDisplay As String In lstEqual
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ItemObejectType)
								Next
							End If

							If (lstExtraPermissions.Count > 0) And (ExactPermissions = False) Then
								For Each strDisplay As String In lstExtraPermissions
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ItemObejectType)
								Next
							End If
						End If
					End If
			End Select


		Catch ex As Exception
			NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
		End Try


	End Function
#End If

#If False Then ' _backup copy of SearchForAdvancedPermissions; left out: BC30451 'StoreReport' is not declared
	''' <summary>
	''' Extends the lookup with a second pass per type. The NOTINHERITED key is searched after the
	''' plain one, and its rows are flagged NO instead of YES. The two base permission list
	''' parameters are not read.
	''' </summary>
	Public Function SearchForAdvancedPermissions_backup(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String) As Boolean
		Dim lstEqual As New List(Of String)
		Dim lstExtraPermissions As New List(Of String)
		Dim strPermsSearch As String = String.Empty

		Try

			Select Case InheritanceType
				Case BuiltinReports.ALLOW_ONLY
					If HoldingAdvancePerms.ContainsKey((strCurrentSID & BuiltinReports.ALLOW)) = True Then
						HoldingAdvancePerms.TryGetValue((strCurrentSID & BuiltinReports.ALLOW), strPermsSearch)
						If String.IsNullOrEmpty(strPermsSearch) = False Then
							'Search permissions with Context to Allow except search string for same inheritance type
							Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermsSearch, lstEqual, lstExtraPermissions)
							If (lstEqual.Count > 0) Then
								For Each strDisplay As String In lstEqual
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ItemObejectType)
								Next
							End If

							If (lstExtraPermissions.Count > 0) And (ExactPermissions = False) Then
								For Each strDisplay As String In lstExtraPermissions
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.YES, ItemObejectType)
								Next
							End If
						End If
					End If

					' The lists and search string are reset between the two lookups so that
					' results from the inherited pass are not stored again with the NO flag.
					lstEqual.Clear()
					lstExtraPermissions.Clear()
					strPermsSearch = String.Empty

					' Since + binds tighter than &, the key is the SID joined to ALLOW followed by
					' NOTINHERITED, the same text a left-to-right join gives.
					If HoldingAdvancePerms.ContainsKey((strCurrentSID & BuiltinReports.ALLOW + BuiltinReports.NOTINHERITED)) = True Then
						HoldingAdvancePerms.TryGetValue((strCurrentSID & BuiltinReports.ALLOW + BuiltinReports.NOTINHERITED), strPermsSearch)
						If String.IsNullOrEmpty(strPermsSearch) = False Then
							'Search permissions with Context to Allow in NI except search string for same inheritance type
							Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermsSearch, lstEqual, lstExtraPermissions)
							If (lstEqual.Count > 0) Then
								For Each strDisplay As String In lstEqual
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.NO, ItemObejectType)
								Next
							End If

							If (lstExtraPermissions.Count > 0) And (ExactPermissions = False) Then
								For Each strDisplay As String In lstExtraPermissions
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.ALLOW_ONLY, BuiltinReports.NO, ItemObejectType)
								Next
							End If
						End If
					End If

				' Deny mirrors Allow: the plain DENY key gives rows flagged YES, then the DENY
				' plus NOTINHERITED key gives rows flagged NO.
				Case BuiltinReports.DENY_ONLY
					If HoldingAdvancePerms.ContainsKey((strCurrentSID & BuiltinReports.DENY)) = True Then
						HoldingAdvancePerms.TryGetValue((strCurrentSID & BuiltinReports.DENY), strPermsSearch)
						If String.IsNullOrEmpty(strPermsSearch) = False Then
							'Search permissions with Context to Deny except search string for same inheritance type
							Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermsSearch, lstEqual, lstExtraPermissions)
							If (lstEqual.Count > 0) Then
								For Each strDisplay As String In lstEqual
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ItemObejectType)
								Next
							End If

							If (lstExtraPermissions.Count > 0) And (ExactPermissions = False) Then
								For Each strDisplay As String In lstExtraPermissions
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.YES, ItemObejectType)
								Next
							End If
						End If
					End If
					' Reset before the not-inherited Deny lookup, for the same reason as in the
					' Allow case.
					lstEqual.Clear()
					lstExtraPermissions.Clear()
					strPermsSearch = String.Empty
					If HoldingAdvancePerms.ContainsKey((strCurrentSID & BuiltinReports.DENY + BuiltinReports.NOTINHERITED)) = True Then
						HoldingAdvancePerms.TryGetValue((strCurrentSID & BuiltinReports.DENY + BuiltinReports.NOTINHERITED), strPermsSearch)
						If String.IsNullOrEmpty(strPermsSearch) = False Then
							'Search permissions with Context to Deny in NI except search string for same inheritance type
							Call SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPermsSearch, lstEqual, lstExtraPermissions)
							If (lstEqual.Count > 0) Then
								For Each strDisplay As String In lstEqual
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.NO, ItemObejectType)
								Next
							End If

							If (lstExtraPermissions.Count > 0) And (ExactPermissions = False) Then
								For Each strDisplay As String In lstExtraPermissions
									Call StoreReport(Username, strShareName, strShareFolderName, strFolderPath, strServerName, strDisplay, strCurrentSID, BuiltinReports.DENY_ONLY, BuiltinReports.NO, ItemObejectType)
								Next
							End If
						End If
					End If
			End Select


		Catch ex As Exception
			NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
		End Try


	End Function
#End If


#End Region

End Class
