' Copies per-report option rows from a source database into the reports database, and reads a
' report's shared-folder paths back into an array. Both Write methods follow one pattern: pick the
' back end from BackEndDatabase, open a source and a destination connection, select the source
' rows for _taskName and the current "Report Name", open an empty destination recordset, and
' append each row column by column. They share the form fields _taskName, _dbRecordset and
' _dataHandler. PrepareSharedFoldersList opens its own connection from a path it is given and
' fills a ByRef array with the folder paths.
Imports NTFSAuditorManager

Imports NTFSAuditorCommon.mGlob
Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Copies the shared-folder rows for the current task and report. With On Error Resume Next, a
	''' failing step is skipped rather than raised, so a failed open leaves its flag False and the
	''' copy below does not run.
	''' </summary>
	Private Sub WriteSharedFoldersOptions()
        On Error Resume Next
		
		' Late-bound Object variables, because these hold ADO COM connections and recordsets.
		Dim ADOConnect, ADOConnectReports, rs, rsReports As Object
		Dim blnADOConnect, blnADOConnectReports As Boolean
		Dim blnReportsource, blnReportDest As Boolean
		
		ADOConnect = Nothing
		ADOConnectReports = Nothing
		rs = Nothing
		rsReports = Nothing
		
		blnADOConnect = False
		blnReportsource = False
		blnADOConnectReports = False
		blnReportDest = False
		
		' On MDB the source is the ARKInfo.src file and both tables share one name. Otherwise the
		' source table carries an "Info" prefix, and the destination name is prefixed with
		' _dataHandler.Gstr_TableTimeStamp.
		If BackEndDatabase = DatabaseKind.MDB Then
			blnADOConnect = OpenConnection(ADOConnect, CurrentPath("ARKInfo.src", True))
            blnADOConnectReports = OpenConnection(ADOConnectReports, _dataHandler.DbName("Reports"))
            blnReportsource = OpenRecordSet(rs, "SELECT * FROM [tblSharedFoldersList] WHERE TaskName = " & Quotes(_taskName) & " AND ReportID = " & Quotes(_dbRecordset("Report Name").value), ADOConnect, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient)
            ' WHERE 1=2 matches no rows, so this opens only the destination table's columns as a
            ' target for AddNew. It uses an optimistic lock and a server cursor, unlike the
            ' read-only source.
            blnReportDest = OpenRecordSet(rsReports, "SELECT * FROM [tblSharedFoldersList] WHERE 1=2", ADOConnectReports, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer)
		Else
            blnADOConnect = OpenDBConnectionEx(ADOConnect, "NTFSSecurityAuditor-" & My.Computer.Name)
            blnADOConnectReports = OpenDBConnectionEx(ADOConnectReports, _dataHandler.SingleSQLDbName("Reports"))
            blnReportsource = OpenRecordsetEx(ADOConnect, rs, "SELECT * FROM [InfotblSharedFoldersList] WHERE TaskName = " & Quotes(_taskName) & " AND ReportID = " & Quotes(_dbRecordset("Report Name").value))
            blnReportDest = OpenRecordsetEx(ADOConnectReports, rsReports, "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList] WHERE 1=2")
		End If
		
		' The copy runs only when both connections and both recordsets opened. Each inner close is
		' reached only for the objects whose open succeeded.
		If blnADOConnect Then
			If blnADOConnectReports Then
				
				If blnReportsource Then
					
					If blnReportDest Then
						
						' Each source row becomes exactly one destination row, so three matching
						' rows mean three AddNew/Update pairs. Columns are copied by name, so both
						' tables must have all seven of these columns.
						While Not rs.EOF
							
							rsReports.AddNew()
							
							rsReports("TaskName").Value = rs("TaskName").Value
							rsReports("ReportID").Value = rs("ReportID").Value
                            rsReports("ServerName").Value = rs("ServerName").Value
							rsReports("Folder Path").Value = rs("Folder Path").Value
							rsReports("Folder Level").Value = rs("Folder Level").Value
							rsReports("Include subFolders").Value = rs("Include subFolders").Value
							rsReports("DomainName").Value = rs("DomainName").Value

							rsReports.Update()
							
                            rs.MoveNext()
                        End While
                        If BackEndDatabase = DatabaseKind.MDB Then
                            CloseRecordset(rsReports, True)
                        Else
                            CloseRecordsetEx(rsReports)
                        End If
					End If
                    If BackEndDatabase = DatabaseKind.MDB Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
					
				End If
				
                If BackEndDatabase = DatabaseKind.MDB Then
                    CloseConnection(ADOConnectReports)
                Else
                    CloseDBConnectionEx(ADOConnectReports)
                End If
			End If
			
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseConnection(ADOConnect)
            Else
                CloseDBConnectionEx(ADOConnect)
            End If
			
		End If
		
        ' This final cleanup releases objects that the nested block may have left open. For
        ' example, if the source recordset opened but the reports connection failed, rs is never
        ' closed inside the block.
        If Not rs Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseRecordset(rs, True)
            Else
                CloseRecordsetEx(rs)
            End If
        End If
		
        If Not rsReports Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseRecordset(rsReports, True)
            Else
                CloseRecordsetEx(rsReports)
            End If
        End If

        If Not ADOConnect Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseConnection(ADOConnect)
            Else
                CloseDBConnectionEx(ADOConnect)
            End If
        End If

        If Not ADOConnectReports Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseConnection(ADOConnectReports)
            Else
                CloseDBConnectionEx(ADOConnectReports)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as WriteSharedFoldersOptions, applied to the folder-permission report-level option
    ''' table.
    ''' </summary>
    Private Sub WriteFolderPermOptions()
        On Error Resume Next

        Dim ADOConnect, ADOConnectReports, rs, rsReports As Object
        Dim blnADOConnect, blnADOConnectReports As Boolean
        Dim blnReportsource, blnReportDest As Boolean

        ADOConnect = Nothing
        ADOConnectReports = Nothing
        rs = Nothing
        rsReports = Nothing

        blnADOConnect = False
        blnReportsource = False
        blnADOConnectReports = False
        blnReportDest = False

        If BackEndDatabase = DatabaseKind.MDB Then
            blnADOConnect = OpenConnection(ADOConnect, CurrentPath("ARKInfo.src", True))
            blnADOConnectReports = OpenConnection(ADOConnectReports, _dataHandler.DbName("Reports"))
            blnReportsource = OpenRecordSet(rs, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE TaskName = " & Quotes(_taskName) & " AND ReportID = " & Quotes(_dbRecordset("Report Name").value), ADOConnect, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient)
            blnReportDest = OpenRecordSet(rsReports, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", ADOConnectReports, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer)
        Else
            blnADOConnect = OpenDBConnectionEx(ADOConnect, "NTFSSecurityAuditor-" & My.Computer.Name)
            blnADOConnectReports = OpenDBConnectionEx(ADOConnectReports, _dataHandler.SingleSQLDbName("Reports"))
            blnReportsource = OpenRecordsetEx(ADOConnect, rs, "SELECT * FROM [InfotblFolderPermReportLevelOptions] WHERE TaskName = " & Quotes(_taskName) & " AND ReportID = " & Quotes(_dbRecordset("Report Name").value))
            blnReportDest = OpenRecordsetEx(ADOConnectReports, rsReports, "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions] WHERE 1=2")
        End If

        If blnADOConnect Then
            If blnADOConnectReports Then

                If blnReportsource Then

                    If blnReportDest Then

                        While Not rs.EOF

                            rsReports.AddNew()

                            rsReports("TaskName").Value = rs("TaskName").Value
                            rsReports("ReportID").Value = rs("ReportID").Value
                            ' Only these three option columns, plus the task and report keys, are
                            ' carried across.
                            rsReports("Hide Identical Permissions").Value = rs("Hide Identical Permissions").Value
                            rsReports("Include Membership").Value = rs("Include Membership").Value
                            rsReports("Include SID").Value = rs("Include SID").Value
                            rsReports.Update()

                            rs.MoveNext()
                        End While
                        If BackEndDatabase = DatabaseKind.MDB Then
                            CloseRecordset(rsReports, True)
                        Else
                            CloseRecordsetEx(rsReports)
                        End If
                    End If
                    If BackEndDatabase = DatabaseKind.MDB Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If

                End If

                If BackEndDatabase = DatabaseKind.MDB Then
                    CloseConnection(ADOConnectReports)
                Else
                    CloseDBConnectionEx(ADOConnectReports)
                End If
            End If

            If BackEndDatabase = DatabaseKind.MDB Then
                CloseConnection(ADOConnect)
            Else
                CloseDBConnectionEx(ADOConnect)
            End If

        End If

        ' Final cleanup, as in the shared-folders method, for whatever the flag checks left open.
        If Not rsReports Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseRecordset(rsReports, True)
            Else
                CloseRecordsetEx(rsReports)
            End If
        End If

        If Not rs Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseRecordset(rs, True)
            Else
                CloseRecordsetEx(rs)
            End If
        End If

        If Not ADOConnect Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseConnection(ADOConnect)
            Else
                CloseDBConnectionEx(ADOConnect)
            End If
        End If

        If Not ADOConnectReports Is Nothing Then
            If BackEndDatabase = DatabaseKind.MDB Then
                CloseConnection(ADOConnectReports)
            Else
                CloseDBConnectionEx(ADOConnectReports)
            End If
        End If

    End Sub
	
	''' <summary>
	''' Fills strFolderPath with the Folder Path values stored for Report_ID and Task_Name in the
	''' database at DBPath. It returns True only when at least one row matched. For a non-MDB back
	''' end, DestinationDBName is the table-name prefix. If an exception is caught, nothing is
	''' returned explicitly, so the result is the Boolean default, False.
	''' </summary>
	Private Function PrepareSharedFoldersList(ByVal Report_ID As String, ByVal Task_Name As String, ByVal DBPath As String, ByRef strFolderPath As Object, ByVal DestinationDBName As String) As Boolean
		Dim blnPrepared As Boolean
		' A Short index limits the rows that can be stored to 32767 entries.
		Dim lngCurrentReportRow As Short
		Dim ADOConnect, rs As Object
		
		ADOConnect = Nothing
		rs = Nothing
		
		Try
			If BackEndDatabase = DatabaseKind.MDB Then
				ADOConnect = CreateObject("ADODB.Connection")
				' On MDB, DBPath is a Jet file path opened directly. Otherwise DBPath is handed to
				' OpenDBConnectionEx, and its Boolean result is ignored in favour of the State
				' check below.
				ADOConnect.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
			Else
				OpenDBConnectionEx(ADOConnect, DBPath)
			End If
			
			blnPrepared = False
			
			' A nonzero ADO State means the connection is open. If it is not open, the function
			' skips the query and returns False.
			If ADOConnect.State Then
				
				If BackEndDatabase = DatabaseKind.MDB Then
					
					rs = CreateObject("ADODB.Recordset")
					' A client-side cursor, so RecordCount is known before the rows are
					' read and can size the array.
					rs.CursorLocation = CursorLocation.adUseClient
					rs.Open("Select [Folder Path] from [tblSharedFoldersList] where [ReportID] = " & Quotes(Report_ID) & " And [TaskName] = " & Quotes(Task_Name), ADOConnect, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
					
				Else
					
	                OpenRecordsetEx_WithLocation(ADOConnect, rs, "Select [Folder Path] from [" & DestinationDBName & "tblSharedFoldersList] where [ReportID] = " & Quotes(Report_ID) & " And [TaskName] = " & Quotes(Task_Name), CursorLocation.adUseClient)
					
				End If
				
				If rs.State Then
					
					If Not rs.EOF Then
						' The array is sized from RecordCount, so 4 rows give indices 0 to 3. With
						' no rows, strFolderPath is left untouched and the result stays False.
						ReDim strFolderPath(rs.recordcount - 1)
						blnPrepared = True
					End If
					
					' Starting at -1 lets the increment at the top of the loop give 0 for the
					' first row.
					lngCurrentReportRow = -1
					
					While Not rs.EOF
						lngCurrentReportRow = lngCurrentReportRow + 1
	                    strFolderPath(lngCurrentReportRow) = rs("Folder Path").Value

						rs.MoveNext()
					End While
					
					rs.Close()
				End If
				
	            ADOConnect.Close()
	        End If
			
			Return blnPrepared
		Catch ex As Exception
            ' Logs the error number and description to the export folder's error log. The Finally
            ' block still runs afterwards.
            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareSharedFoldersList", Nothing)
		Finally
			' The Finally block closes whatever is still open after either path. The inner Try
			' swallows any close error, so cleanup never replaces the result or the logged error.
			Try
				If Not rs Is Nothing AndAlso rs.State <> 0 Then rs.Close()
				If Not ADOConnect Is Nothing AndAlso ADOConnect.State <> 0 Then ADOConnect.Close()
			Catch
			End Try
	        rs = Nothing
	        ADOConnect = Nothing
		End Try
		
    End Function
	
End Class
