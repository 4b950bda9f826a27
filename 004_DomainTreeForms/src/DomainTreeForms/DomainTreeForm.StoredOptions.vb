' Two lookups read stored settings from a database and return a Short option value: one by report
' name, the other by domain name with optional task and report filters. Each picks a path from
' BackEndDatabase. The MDB path creates its ADODB connection and recordset objects here and uses a
' bare or bracketed table name. Any other backend goes through the Ex helpers and prefixes the
' table name with a table resource name. In both functions only the first matching row is read, 0
' is the fallback result, and every exit passes through a shared cleanup label that closes the
' recordset and connection.
Namespace DomainTreeForms
Partial Public Class DomainTreeForm
	Inherits Form
	
	''' <summary>
	''' Returns the Host Input Option of the first row whose Report Name matches, and hands back
	''' that row's Profile Name and Profile Type through the ByRef arguments.
	''' </summary>
	Public Function GetPermissionReportHostInputOption(ByVal strReportName As String, ByRef strProfileName As String, ByRef ProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum) As Short
		On Error GoTo ErrTrap
		
		Dim cnADO As Object
		Dim rsRecords As Object
		Dim blnRecResults As Boolean
		Dim sSQL As String
		Dim DBConnected As Boolean
		
		Dim strConnection As String
		Dim strTableName As String
		
		blnRecResults = False
		' Both ByRef outputs are reset before any database work, so a missing row, a failed
		' connection or a logged error leaves the caller with vbNullString and spTypeUnknown.
		strProfileName = vbNullString
		ProfileType = NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown
		Dim strResourceName As String = String.Empty

		' BackEndDatabase MDB uses DbName with ADODB objects created here. Any other value uses
		' the Ex helpers and a table resource name.
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			strConnection = _dataHandler.DbName("Reports")
		Else
			strConnection = _dataHandler.SingleSQLDbName("Reports")
			strResourceName = _dataHandler.GetTableResName("Reports")
		End If
		
		' strResourceName is filled only on the non-MDB path, where it prefixes the table name
		' inside the brackets.
		strTableName = "[" & strResourceName & "tblReportHostInputSettings]"
		' The WHERE text is kept apart from the SELECT so it can be appended to whichever table
		' name the backend branch built.
		sSQL = " WHERE [Report Name] = " & DomainScanFunctions.Quotes(strReportName)
		
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			cnADO = CreateObject("ADODB.Connection")
			DBConnected = NTFSAuditorCommon.mGlob.OpenConnection(cnADO, strConnection)
		Else
			DBConnected = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cnADO, strConnection)
		End If
		
		' The result is set to 0 before any reading, so only a found row changes it.
		GetPermissionReportHostInputOption = 0
		
		If DBConnected Then
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				rsRecords = CreateObject("ADODB.Recordset")
				' The cursor is forward-only and read-only because the code reads just the current
				' row once and never moves or edits it.
				blnRecResults = NTFSAuditorCommon.mGlob.OpenRecordSet(rsRecords, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & sSQL, cnADO, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly, NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
			Else
				blnRecResults = NTFSAuditorCommon.mGlob.OpenRecordsetEx(cnADO, rsRecords, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & sSQL)
			End If
			If blnRecResults Then
				' When several rows share the report name, only the first one the recordset
				' returns is used.
				If Not rsRecords.EOF Then
					GetPermissionReportHostInputOption = rsRecords("Host Input Option").Value
					strProfileName = rsRecords("Profile Name").Value
					' The stored field value is assigned straight into the enum, so the column
					' must hold a value that converts to ScanProfileTypeEnum.
					ProfileType = rsRecords("Profile Type").Value
				End If
				If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
					NTFSAuditorCommon.mGlob.CloseRecordset(rsRecords, True)
				Else
					NTFSAuditorCommon.mGlob.CloseRecordsetEx(rsRecords)
				End If
			End If
			
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				NTFSAuditorCommon.mGlob.CloseConnection(cnADO)
			Else
				NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cnADO)
			End If
		End If
		
' Both the normal fall-through and the Resume from ErrTrap reach this label, so these close calls
' run on every exit, including after the closes above.
Exit_Renamed: 
		
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			NTFSAuditorCommon.mGlob.CloseRecordset(rsRecords, True)
		Else
			NTFSAuditorCommon.mGlob.CloseRecordsetEx(rsRecords)
		End If
		
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			NTFSAuditorCommon.mGlob.CloseConnection(cnADO)
		Else
			NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cnADO)
		End If
		
		
		Exit Function
		
ErrTrap: 
		NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetPermissionReportHostInputOption")
		Resume Exit_Renamed
		
	End Function
	
	''' <summary>
	''' Returns the Scan Option stored for a domain. blnFromSchedule selects the TempScheduleInfo
	''' source instead of Schedule, and the optional task and report names narrow the match only
	''' when they are not empty.
	''' </summary>
	Public Function GetDomainScanOption(ByRef strDomainName As String, Optional ByRef strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False) As Short
		On Error GoTo ErrTrap
		
		Dim cnADO As Object
		Dim rsRecords As Object
		Dim blnRecResults As Boolean
		Dim sSQL As String
		Dim DBConnected As Boolean
		
		Dim strConnection As String
		Dim strTableName As String
		Dim strResourceName As String = String.Empty
		blnRecResults = False
		' Both sources use the same table name. Only the connection, plus the resource prefix on
		' non-MDB, differs between them.
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			If blnFromSchedule = True Then
				strTableName = "tblDomainScanOption"
				strConnection = _dataHandler.DbName("TempScheduleInfo")
			Else
				strTableName = "tblDomainScanOption"
				strConnection = _dataHandler.DbName("Schedule")
			End If
		Else
			If blnFromSchedule = True Then
				strResourceName = _dataHandler.GetTableResName("TempScheduleInfo")
				strTableName = "[" & strResourceName & "tblDomainScanOption]"
				strConnection = _dataHandler.SingleSQLDbName("TempScheduleInfo")
			Else
				strResourceName = _dataHandler.GetTableResName("Schedule")
				strTableName = "[" & strResourceName & "tblDomainScanOption]"
				strConnection = _dataHandler.SingleSQLDbName("Schedule")
			End If
		End If
		
		sSQL = " where [Domain Name] = " & DomainScanFunctions.Quotes(strDomainName)
		' Example: domain CORP, task Nightly and an empty report give " where [Domain Name] = "
		' plus the quoted CORP, then " And [TaskName] = " plus the quoted Nightly. The report
		' clause is skipped.
		If Not DomainScanFunctions.ISEmpty(strTaskName) Then sSQL = sSQL & " And [TaskName] = " & DomainScanFunctions.Quotes(strTaskName)
		If Not DomainScanFunctions.ISEmpty(strReport) Then sSQL = sSQL & " And [Report Name] = " & DomainScanFunctions.Quotes(strReport)
		' Unlike the first function, the connection and the query are opened together in each
		' branch, so the recordset is only requested once the connection succeeds.
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			cnADO = CreateObject("ADODB.Connection")
			DBConnected = NTFSAuditorCommon.mGlob.OpenConnection(cnADO, strConnection)
			If DBConnected Then
				rsRecords = CreateObject("ADODB.Recordset")
				blnRecResults = NTFSAuditorCommon.mGlob.OpenRecordSet(rsRecords, "Select * from " & strTableName & sSQL, cnADO, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly, NTFSAuditorCommon.mGlob.CursorLocationEnum.adUseClient)
			End If
		Else
			DBConnected = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cnADO, strConnection)
			If DBConnected Then
				blnRecResults = NTFSAuditorCommon.mGlob.OpenRecordsetEx(cnADO, rsRecords, "Select * from " & strTableName & sSQL)
			End If
		End If
		
		' Defaulting to 0 here covers a failed connection, a failed query and a query with no rows
		' alike.
		GetDomainScanOption = 0
		
		
		If DBConnected Then
			If blnRecResults Then
				If Not rsRecords.EOF Then
					' Only the first matching row's Scan Option is returned, even if the filters
					' match several schedule rows.
					GetDomainScanOption = rsRecords("Scan Option").Value
				End If
				If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
					NTFSAuditorCommon.mGlob.CloseRecordset(rsRecords, True)
				Else
					NTFSAuditorCommon.mGlob.CloseRecordsetEx(rsRecords)
				End If
			End If
			
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
				NTFSAuditorCommon.mGlob.CloseConnection(cnADO)
			Else
				NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cnADO)
			End If
		End If
		
' Reached by fall-through and by Resume from ErrTrap, so the close calls run on every exit, just
' as in the first function.
Exit_Renamed: 
		
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			NTFSAuditorCommon.mGlob.CloseRecordset(rsRecords, True)
		Else
			NTFSAuditorCommon.mGlob.CloseRecordsetEx(rsRecords)
		End If
		
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
			NTFSAuditorCommon.mGlob.CloseConnection(cnADO)
		Else
			NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cnADO)
		End If
		
		
		Exit Function
		
ErrTrap: 
		' After logging, Resume sends control to the cleanup label, and the function returns 0 or
		' the Scan Option already read.
		NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainScanOption")
		Resume Exit_Renamed
		
	End Function
End Class
End Namespace
