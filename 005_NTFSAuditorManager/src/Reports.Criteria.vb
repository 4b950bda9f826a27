' Supplies per-report option lists, their captions and SQL column lists for the Reports class, all
' chosen from the current tab name in _dataHandler.GStr_Tab with the "Reports-" text removed.
' GetCriteria1 and GetCriteria2 give the choices for two criteria, and GetCriteria1Caption and
' GetCriteria2Caption give the matching label texts. Each list property covers the same set of
' report names as its caption property, so a report added to one should be added to the other.
' Fields builds a column list whose shape depends on the back-end database option, on the SID and
' membership flags, and on which permission sets are selected. Every getter re-reads the tab name
' on each call, so the tab must be set before any of these properties are read.
Option Strict Off
Option Explicit On

Imports System
Imports NTFSAuditorCommon
Imports NTFSAuditorManager.Utility
Imports System.IO
Imports System.Linq
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Reports

	'===================================================================================================
	Public ReadOnly Property GetCriteria1() As String()
		Get
			' Left undimensioned for tab names with no case below, such as Report14 or Report222.
			Dim Lstr_Values() As String
			' Replace strips every occurrence of "Reports-", so "Reports-Report4" becomes
			' "Report4". Select Case then compares whole strings, so "Report114" does not match
			' "Report11" or "Report14".
			Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")
				Case "Report1"
					' ReDim takes the upper bound, not the count, so ReDim Lstr_Values(1) makes
					' two slots, 0 and 1.
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Trusted"
					Lstr_Values(1) = "Trusting"

				Case "Report2" 'Servers
					ReDim Lstr_Values(3)
					Lstr_Values(0) = "OS type (e.g. Windows 2000 Server)"
					Lstr_Values(1) = "Server type (e.g. Domain Controller, Member Server)"
					Lstr_Values(2) = "Service Pack"
					Lstr_Values(3) = "Build Number"

				Case "Report3"
					' Upper bound 8 gives nine entries. Report6 and Report7 repeat this same
					' nine-item OS list, and Report4 and Report5 use only its first four server
					' entries.
					ReDim Lstr_Values(8)
					Lstr_Values(0) = "Windows 2008 Server"
					Lstr_Values(1) = "Windows 2003 Server"
					Lstr_Values(2) = "Windows 2000 Server"
					Lstr_Values(3) = "Windows NT Server"
					Lstr_Values(4) = "Windows Vista"
					Lstr_Values(5) = "Windows 7 Enterprise"
					Lstr_Values(6) = "Windows 2000 Professional"
					Lstr_Values(7) = "Windows XP Professional"
					Lstr_Values(8) = "Windows NT Workstation"

				Case "Report4" 'Domain Controller
					ReDim Lstr_Values(3)
					Lstr_Values(0) = "Windows 2008 Server"
					Lstr_Values(1) = "Windows 2003 Server"
					Lstr_Values(2) = "Windows 2000 Server"
					Lstr_Values(3) = "Windows NT Server"

				Case "Report5" 'Application Server
					ReDim Lstr_Values(3)
					Lstr_Values(0) = "Windows 2008 Server"
					Lstr_Values(1) = "Windows 2003 Server"
					Lstr_Values(2) = "Windows 2000 Server"
					Lstr_Values(3) = "Windows NT Server"

				Case "Report6" 'Running Service
					ReDim Lstr_Values(8)
					Lstr_Values(0) = "Windows 2008 Server"
					Lstr_Values(1) = "Windows 2003 Server"
					Lstr_Values(2) = "Windows 2000 Server"
					Lstr_Values(3) = "Windows NT Server"
					Lstr_Values(4) = "Windows Vista"
					Lstr_Values(5) = "Windows 7 Enterprise"
					Lstr_Values(6) = "Windows 2000 Professional"
					Lstr_Values(7) = "Windows XP Professional"
					Lstr_Values(8) = "Windows NT Workstation"

				Case "Report7" 'Audit Setting
					ReDim Lstr_Values(8)
					Lstr_Values(0) = "Windows 2008 Server"
					Lstr_Values(1) = "Windows 2003 Server"
					Lstr_Values(2) = "Windows 2000 Server"
					Lstr_Values(3) = "Windows NT Server"
					Lstr_Values(4) = "Windows Vista"
					Lstr_Values(5) = "Windows 7 Enterprise"
					Lstr_Values(6) = "Windows 2000 Professional"
					Lstr_Values(7) = "Windows XP Professional"
					Lstr_Values(8) = "Windows NT Workstation"

				' Report8 combines the user types of Report9 with the group types of Report10 in
				' one four-item list.
				Case "Report8" 'Account Type
					ReDim Lstr_Values(3)
					Lstr_Values(0) = "Built-in User"
					Lstr_Values(1) = "Custom User"
					Lstr_Values(2) = "Local Group"
					Lstr_Values(3) = "Global Group"

				Case "Report9" 'User Type
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Built-in User"
					Lstr_Values(1) = "Custom User"

				Case "Report10" 'Group Type
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Local Group"
					Lstr_Values(1) = "Global Group"

				Case "Report11" 'User Type
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Built-in User"
					Lstr_Values(1) = "Custom User"

				Case "Report12" 'User Type
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Built-in User"
					Lstr_Values(1) = "Custom User"

				Case "Report13" 'User Type
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Built-in User"
					Lstr_Values(1) = "Custom User"

				' Report15 and Report114 share the same two-item User/Group list; their second
				' criteria differ.
				Case "Report15" 'Account Type
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "User"
					Lstr_Values(1) = "Group"

				' A comma-separated Case gives Report16 and Report17 one shared list.
				Case "Report16", "Report17" 'Share Type
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Folder Share"
					Lstr_Values(1) = "Admin Share"

				Case "Report114" 'Account Type
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "User"
					Lstr_Values(1) = "Group"
			End Select
			' The array goes out through VB6.CopyArray, so callers receive the result of that call
			' rather than the local variable itself.
			GetCriteria1 = VB6.CopyArray(Lstr_Values)
		End Get
	End Property
	'===================================================================================================
	Public ReadOnly Property GetCriteria2() As String()
		Get
			' As in GetCriteria1, this stays undimensioned for any tab not listed below, for
			' example Report1 to Report3, Report8 to Report10, or Report16 and Report17.
			Dim Lstr_Values() As String
			Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")

				Case "Report4" 'Domain Controller
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Primary Domain Controller"
					Lstr_Values(1) = "Backup Domain Controller"

				Case "Report5" 'Application Server
					ReDim Lstr_Values(2)
					Lstr_Values(0) = "IIS Server"
					Lstr_Values(1) = "Exchange Server"
					Lstr_Values(2) = "SQL Server"

				Case "Report6" 'Running Service
					ReDim Lstr_Values(2)
					Lstr_Values(0) = "TCP/IP Services"
					Lstr_Values(1) = "Telnet Services"
					Lstr_Values(2) = "FTP Servcies"

				Case "Report7" 'Audit Setting
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Enabled"
					Lstr_Values(1) = "Disabled"

				Case "Report11" 'Account Status
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Disabled"
					Lstr_Values(1) = "Active"

				Case "Report12" 'Locked out status
					ReDim Lstr_Values(1)
					Lstr_Values(0) = "Locked Out"
					Lstr_Values(1) = "Not Locked Out"

				Case "Report13" 'Password Options
					ReDim Lstr_Values(2)
					Lstr_Values(0) = "Password never expires"
					Lstr_Values(1) = "User must change password at next logon"
					Lstr_Values(2) = "User cannot change password"

				Case "Report114" 'Groups
					' Upper bound 16 gives seventeen group names, indexes 0 through 16. The blank
					' lines only group them and change no index.
					ReDim Lstr_Values(16)
					Lstr_Values(0) = "Administrators"
					Lstr_Values(1) = "Account Operators"
					Lstr_Values(2) = "Backup Operators"

					Lstr_Values(3) = "Domain Admins"
					Lstr_Values(4) = "Domain Computers"
					Lstr_Values(5) = "Domain Controllers"
					Lstr_Values(6) = "Domain Guests"
					Lstr_Values(7) = "Domain Users"

					Lstr_Values(8) = "Enterprise Admins"
					Lstr_Values(9) = "Guests"

					Lstr_Values(10) = "Power Users"
					Lstr_Values(11) = "Pre-Windows 2000 Compatible Access"
					Lstr_Values(12) = "Print Operators"
					Lstr_Values(13) = "Replicator"
					Lstr_Values(14) = "Schema Admins"

					Lstr_Values(15) = "Server Operators"
					Lstr_Values(16) = "Users"

				Case "Report15" 'Rights
					ReDim Lstr_Values(2)
					Lstr_Values(0) = "Log on locally"
					Lstr_Values(1) = "Log on as a service"
					Lstr_Values(2) = "Log on as a batch job"
			End Select
			' The report names with a case here match those that get a non-empty caption from
			' GetCriteria2Caption.
			GetCriteria2 = VB6.CopyArray(Lstr_Values)
		End Get
	End Property

	'===================================================================================================
	Public ReadOnly Property GetCriteria1Caption() As String
		Get
			' Every tab that reaches the Case Else below gets an empty caption, so this property
			' never returns an unset string.
			Dim Lstr_Caption As String
			Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")
				Case "Report1"
					Lstr_Caption = "Trusted/Trusting Domains:"
				Case "Report2"
					Lstr_Caption = "Properties:"

				' Report3 to Report7 share the "OS Type:" label, matching the OS lists
				' GetCriteria1 returns for them.
				Case "Report3", "Report4", "Report5", "Report6", "Report7"
					Lstr_Caption = "OS Type:"
				Case "Report8"
					Lstr_Caption = "Account Type:"
				Case "Report9"
					Lstr_Caption = "User Type:"
				Case "Report10"
					Lstr_Caption = "Group Type:"
				' Report11 to Report13 repeat the "User Type:" label that Report9 uses, matching
				' their shared Built-in/Custom list.
				Case "Report11", "Report12", "Report13"
					Lstr_Caption = "User Type:"
				Case "Report114"
					Lstr_Caption = "Account Type:"
				Case "Report15"
					Lstr_Caption = "Account Type:"
				Case "Report16", "Report17"
					Lstr_Caption = "Share Type:"
				' Report names without a first criterion list fall through to an empty caption.
				Case Else
					Lstr_Caption = ""
			End Select
			GetCriteria1Caption = Lstr_Caption
		End Get
	End Property

	Public ReadOnly Property GetCriteria2Caption() As String
		Get
			' Initialised to an empty string here rather than through a Case Else, so unmatched
			' tabs still return "".
			Dim Lstr_Caption As String = ""
			Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")

				Case "Report4"
					Lstr_Caption = "Domain Controller type:"
				Case "Report5"
					Lstr_Caption = "Application Server Type:"
				Case "Report6"
					Lstr_Caption = "Running Service:"
				Case "Report7"
					Lstr_Caption = "Audit Setting:"
				Case "Report11", "Report12"
					Lstr_Caption = "Account Status:"
				Case "Report13"
					Lstr_Caption = "Password Settings:"
				Case "Report114"
					Lstr_Caption = "Groups:"
				Case "Report15"
					Lstr_Caption = "Rights:"
			End Select
			GetCriteria2Caption = Lstr_Caption
		End Get
	End Property

	''' <summary>
	''' Returns a comma-separated column list that goes into a query. Each branch assigns the
	''' property name directly, and the getter returns whatever was last assigned, or Nothing if no
	''' branch assigns it.
	''' </summary>
	Public ReadOnly Property Fields() As String
		Get
			Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")
				Case "Report16"
					' The back-end option chooses the SQL dialect. The MDB branch uses Access iif
					' with & for joining text, and the other branch uses a CASE expression with +.
					If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
						' Joins domain and server with a backslash, so DomainName "CORP" and
						' ServerName "FS01" give "CORP\FS01". When the domain test matches, the
						' server name alone is shown.
						Fields = "iif([DomainName] =' ', [ServerName] , [DomainName] & '\' & [ServerName]), [ShareName],[Path], [MaximumUses], [Comment]"
					Else
						' The CASE result is named [Domain/Server]. The MDB branch leaves that
						' first column without an alias.
						Fields = "(Select Case when ([DomainName]='') THEN [ServerName] else [DomainName] + '\'+ [ServerName] END )as [Domain/Server], [ShareName],[Path], [MaximumUses], [Comment]"
					End If

				Case "Report17"
					If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
						' Unlike Report16, the domain and server columns here are prefixed with
						' tblShare, while the other columns stay unqualified.
						Fields = "iif(tblShare.[DomainName] =' ', tblShare.[ServerName] , tblShare.[DomainName] & '\' & tblShare.[ServerName]), [ShareName],[Path], [UserName], [Security], [MaximumUses], [Comment]"
					Else
						' Uses three-part names: database "NTFSSecurityAuditor-" plus the local
						' machine name, schema dbo, and table Gstr_TableTimeStamp followed by
						' "tblShare". With machine name SRV1 and prefix P, this gives
						' [NTFSSecurityAuditor-SRV1].dbo.[PtblShare].[DomainName].
						Fields = " (Select Case when ([NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName]='') " & _
												"THEN [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] " & _
												 "else [NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName] + '\'+ " & _
												  "[NTFSSecurityAuditor-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] " & _
													"END )as [Domain/Server], [ShareName],[Path], [UserName], [Security], [MaximumUses], [Comment]"

					End If

				Case "Report222"
					' The two flags give four layouts. IncludeSID adds [SID] after [Owner], and
					' IncludeMembership adds [Member of] after [Account Type]. With both set there
					' are 11 columns, and with neither there are 9.
					If IncludeMembership And IncludeSID Then
						Fields = "[User Name], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Member of],[Access Type], [Inherited], [Security], [Apply To]"
					ElseIf IncludeMembership Then
						Fields = "[User Name], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Member of],[Access Type], [Inherited], [Security], [Apply To]"
					ElseIf IncludeSID Then
						Fields = "[User Name], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Access Type], [Inherited], [Security], [Apply To]"
					Else
						Fields = "[User Name], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Access Type], [Inherited], [Security], [Apply To]"
					End If
				' Same four-way choice as Report222, but the folder columns come before [User
				' Name].
				Case "Report211"
					If IncludeMembership And IncludeSID Then
						Fields = "[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
					ElseIf IncludeMembership Then
						Fields = "[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
					ElseIf IncludeSID Then
						Fields = "[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
					Else
						Fields = "[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
					End If
				' For the file-level layouts, [Member of] comes after [Access Type] rather than
				' after [Account Type], so both flags give 12 columns.
				Case "Report223"
					If IncludeMembership And IncludeSID Then
						Fields = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type],[Member of], [Inherited],[Security], [Apply To]"
					ElseIf IncludeMembership Then
						Fields = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type],[Member of], [Inherited],[Security], [Apply To]"
					ElseIf IncludeSID Then
						Fields = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
					Else
						Fields = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
					End If

				' Same column set as Report223, with the path, name and type columns moved ahead
				' of [Owner] and [User Name].
				Case "Report212"
					If IncludeMembership And IncludeSID Then
						Fields = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type] ,[Access Type],[Member of],[Inherited], [Security], [Apply To]"
					ElseIf IncludeMembership Then
						Fields = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Member of],[Inherited], [Security], [Apply To]"
					ElseIf IncludeSID Then
						Fields = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
					Else
						Fields = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
					End If

				' A fixed list with no flag handling. Each bracketed name must match a column
				' exactly as the source query spells it.
				Case "Report213"
					Fields = "[Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]," & _
									"[Type(Inherited & Explicit)]"
				' Report214 and Report224 return identical lists, as do Report215 and Report225
				' below.
				Case "Report214"
					Fields = "[Folder Path], [Sub-Folders], [Owner], [User/Group Name]," & _
									"[Type (Inherited & Explicit)],[Effective Permissions]"
				Case "Report224"
					Fields = "[Folder Path], [Sub-Folders], [Owner], [User/Group Name]," & _
								"[Type (Inherited & Explicit)],[Effective Permissions]"
				Case "Report215"
					Fields = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], " & _
									"[Type (Inherited & Explicit)],[Effective Permissions]"
				Case "Report225"
					Fields = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], " & _
								"[Type (Inherited & Explicit)],[Effective Permissions]"


				' Any other report gets search columns only when IsSearchReport is set. Every
				' search layout begins with the same three path and type columns and ends with the
				' same five: control type, inheritance, owner, account and SID.
				Case Else
					If IsSearchReport Then
						' Non-exact searches may add an extra permissions column. Advanced
						' selections take precedence over Basic, and Basic over Common, because
						' the ElseIf chain stops at the first non-empty set.
						If Not ExactPermissions Then
							If AdvancedPermissions.Count > 0 Then
								' With Advanced permissions and an audit selection that holds
								' permissions, the list gets [Permissions] plus [Additional
								' Permissions], making 10 columns. With an empty selection it gets
								' 9 columns, and with no selection it uses the special-permission
								' pair.
								If (AuditReportInfoSelection IsNot Nothing) Then
									If AuditReportInfoSelection.Permissions.Count > 0 Then
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Additional Permissions]," & _
													"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
													"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								Else
									Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Special Permissions],[Special Extra Permissions]," & _
													"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
								End If

							ElseIf BasicPermissions.Count > 0 Then 'Basic
								' Basic selections pair [Permissions] with [Extra Permissions];
								' Common selections below show [Permissions] alone.
								Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Extra Permissions]," & _
														"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
							ElseIf CommonPermissions.Count > 0 Then 'Common
								Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
														"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
							Else
								' With no permission set selected, a non-audit report uses IsBasic
								' to choose between the plain and special permission columns.
								If Not IsAuditReport Then
									If IsBasic Then
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
															"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Special Permissions]," & _
															"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								End If

								' Runs only for audit reports, so at most one of these two blocks
								' assigns Fields. An audit report with no AuditReportInfoSelection
								' assigns nothing here, and the getter returns Nothing.
								If IsAuditReport AndAlso AuditReportInfoSelection IsNot Nothing Then
									If AuditReportInfoSelection.Permissions.Count > 0 Then
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Additional Permissions]," & _
														"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
														"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								End If
							End If

						Else
							' The exact-permissions branch has the same decision shape, but every
							' outcome drops the extra column and gives 9 columns. The
							' audit-selection test therefore only decides between [Permissions]
							' and [Special Permissions].
							If AdvancedPermissions.Count > 0 Then
								If (AuditReportInfoSelection IsNot Nothing) Then
									If AuditReportInfoSelection.Permissions.Count > 0 Then
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
													"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
													"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								Else
									Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Special Permissions]," & _
													"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
								End If

							ElseIf BasicPermissions.Count > 0 Then 'Basic
								Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
														"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
							ElseIf CommonPermissions.Count > 0 Then 'Common
								Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
														"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
							Else
								' As in the non-exact branch, IsBasic decides the column name only
								' when the report is not an audit.
								If Not IsAuditReport Then
									If IsBasic Then
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
															"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Special Permissions]," & _
															"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								End If

								' Both outcomes here give the same 9-column list. As above, an
								' audit report without a selection leaves Fields unassigned.
								If IsAuditReport AndAlso AuditReportInfoSelection IsNot Nothing Then
									If AuditReportInfoSelection.Permissions.Count > 0 Then
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
														"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									Else
										Fields = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions]," & _
														"[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
									End If
								End If
							End If

						End If
					Else
						' Non-search reports without a named case get an explicit empty string
						' rather than Nothing.
						Fields = String.Empty
					End If
			End Select

		End Get
	End Property

End Class
