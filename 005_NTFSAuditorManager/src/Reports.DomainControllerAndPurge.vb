' Deletes stored report rows whose paths fall under given folder prefixes, and looks up a domain
' controller host name for a domain. Both methods read the same kind of back end, either an Access
' file reached through ADO or a SQL database reached through OpenDBConnectionEx. For purging,
' ReportID selects a fixed trio of tables: a detail table, its security table and the tblStatus
' rows for that report. Search reports are purged by task name instead of by path. Errors in
' either method are written to the log and not passed back to the caller.
Imports NTFSAuditorCommon
Imports App.SystemReport

Partial Public Class Reports

    ''' <summary>
    ''' Looks up the tblservers row whose Domain Name matches and whose Server Type is DC, and
    ''' copies its Host Name into DCList. Only the record the recordset is positioned on is read, so
    ''' DCList receives one host name even if several rows match. If the connection or recordset
    ''' does not open, DCList is left as it was.
    ''' </summary>
    Private Sub CollectDomainList(ByVal StrDomainName As String, ByRef DCList As String)

        Dim CN_Access As Object = Nothing

        Dim RS_Access As Object = Nothing

        Try

            ' The connection goes to the file that CurrentPath resolves for the given name.
            ' OpenConnection reports success through its return value, and the query runs only
            ' when it is True.
            If DatabaseHelpers.OpenConnection(CN_Access, CurrentPath("ArkMain.lst", True)) Then
                ' Single quotes inside the name are doubled before the name is wrapped in quotes,
                ' so a name such as O'Neil becomes 'O''Neil' and cannot end the SQL string literal
                ' early. StrDomainName is ByVal, so the caller's variable keeps its unquoted
                ' value.
                StrDomainName = "'" + Replace(StrDomainName, "'", "''") + "'"
                ' The recordset is forward-only, read-only and server-side, which is enough for
                ' reading the first matching row once.
                If DatabaseHelpers.OpenRecordSet(RS_Access, "Select * from tblservers where [Domain Name]=" + StrDomainName + "and [Server Type]=" + "'" + "DC" + "'", CN_Access, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly, DatabaseHelpers.AdoCursorLocation.adUseServer) Then
                    ' Only the current record's field is read, so no loop runs over further
                    ' matches.
                    DCList = RS_Access("Host Name").Value
                End If
            End If

        Catch ex As Exception
            ' Any failure, including a field read on a recordset with no current row, ends here.
            ' DCList keeps whatever value it held before the call.
            WriteToLog(Err.Number, Err.Description, "reports", "CollectDomainList")
        End Try
    End Sub

    ''' <summary>
    ''' Removes stored report rows for every non-blank path prefix in SizeArray from the database at
    ''' DBPath. ReportID decides which tables are purged. ReportID and DBPath are ByRef but are
    ''' never reassigned.
    ''' </summary>
    Private Sub PurgeReportEntries(ByRef ReportID As String, ByRef SizeArray As Object, ByRef DBPath As String)
        ' Short, so the loop index can reach at most 32767 entries of SizeArray.
        Dim i As Short
        Dim SubStringToDelete As String
        Dim CN_Access As Object = Nothing

        ' Holds the SQL-side connection that OpenDBConnectionEx fills in. The same object is
        ' passed to every ZapSQLTableWithConnection call and then to CloseDBConnectionEx.
        Dim RS_IOpendatabase As Object = Nothing
        ' Receives the result of OpenDBConnectionEx; the SQL deletes run only when it is True.
        Dim bStatus As Boolean
        Try
            ' Only the MDB and SQL options are handled. With any other back-end setting the method
            ' does nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' A late-bound ADO connection is created and opened with the Jet 4.0 provider. The
                ' deletes below go through Zap with DBPath rather than through this object, so
                ' here the connection acts as the check that the file can be opened.
                CN_Access = CreateObject("ADODB.Connection")
                CN_Access.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
                ' ADO State is numeric; any nonzero value, such as adStateOpen, counts as True
                ' here.
                If CN_Access.State Then
                    ' UBound works on whatever array SizeArray holds. For an empty array UBound
                    ' returns -1 and the loop body never runs. A value that is not an array raises
                    ' an error, which the Catch below handles.
                    For i = 0 To UBound(SizeArray)
                        ' Blank or all-space entries are skipped. Without this check, the pattern
                        ' would become just "%" and the LIKE deletes would match every path in the
                        ' tables.
                        If Not (Trim(SizeArray(i)) = "") Then
                            ' The trailing % turns the prefix into a LIKE pattern. For example,
                            ' C:\Data becomes C:\Data%, which matches C:\Data\Sub\file.txt.
                            SubStringToDelete = SizeArray(i) & "%"
                            ' Each report ID purges the same way: its detail table by its path
                            ' column, its security table by SecFolderPath, and tblStatus by the
                            ' prefix and ReportName equal to ReportID. Quotes wraps each value
                            ' before it is joined into the condition.
                            If ReportID = "Report222" Then
                                DatabaseHelpers.Zap("[tblUserGroups-Folders]", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblUserGroups-FolderSecurity]", DBPath, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report211" Then
                                DatabaseHelpers.Zap("[tblFolders-UserGroups]", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblFolders-UserGroups-FolderSecurity]", DBPath, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report223" Then
                                ' The file-level reports (223, 212, 215, 225) match on the
                                ' [Folder/File Path] and [SecFolder/FilePath] columns instead of
                                ' the folder columns. Their tblStatus delete still uses [Folder
                                ' Path].
                                DatabaseHelpers.Zap("[tblUserGroups-Files]", DBPath, "[Folder/File Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblUserGroups-FileSecurity]", DBPath, "[SecFolder/FilePath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report212" Then
                                DatabaseHelpers.Zap("[tblFiles-UserGroups]", DBPath, "[Folder/File Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblFiles-UserGroups-FileSecurity]", DBPath, "[SecFolder/FilePath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report213" Then
                                DatabaseHelpers.Zap("[tblFolders-Users-FolderPermissions]", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblFolders-User-FolderPermissionsSecurity]", DBPath, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report214" Then
                                DatabaseHelpers.Zap("[tblFolders-Users-EffectivePermissions]", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblFolders-User-EffectivePermissionsSecurity]", DBPath, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report224" Then
                                DatabaseHelpers.Zap("[tblFolders-Specific-EffectivePermissions]", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblFolders-Specific-EffectivePermissionsSecurity]", DBPath, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report215" Then
                                DatabaseHelpers.Zap("[tblFiles-Users-EffectivePermissions]", DBPath, "[Folder/File Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblFiles-User-EffectivePermissionsSecurity]", DBPath, "[SecFolder/FilePath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report225" Then
                                DatabaseHelpers.Zap("[tblFiles-Specific-EffectivePermissions]", DBPath, "[Folder/File Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("[tblFiles-Specific-EffectivePermissionsSecurity]", DBPath, "[SecFolder/FilePath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf IsSearchReport Then
                                ' IsAuditReport picks between the PowerSearch tables and the
                                ' AuditPowerSearch tables. Both sets are purged the same way.
                                If Not IsAuditReport Then
                                    ' Search tables are cleared by TaskName equal to the class's
                                    ' ReportName, not by path. These two deletes therefore repeat
                                    ' with the same condition on every non-blank prefix, and only
                                    ' the tblStatus delete depends on the prefix.
                                    DatabaseHelpers.Zap("[tblFolders-PowerSearch-Property]", DBPath, "[TaskName]=" + DatabaseHelpers.Quotes(ReportName))
                                    DatabaseHelpers.Zap("[tblFolders-PowerSearch-Security]", DBPath, "[TaskName]=" + DatabaseHelpers.Quotes(ReportName))
                                    DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                                Else
                                    DatabaseHelpers.Zap("[tblFolders-AuditPowerSearch-Property]", DBPath, "[TaskName]=" + DatabaseHelpers.Quotes(ReportName))
                                    DatabaseHelpers.Zap("[tblFolders-AuditPowerSearch-Security]", DBPath, "[TaskName]=" + DatabaseHelpers.Quotes(ReportName))
                                    DatabaseHelpers.Zap("tblStatus", DBPath, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                                End If
                            End If
                        End If
                    Next
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' OpenDBConnectionEx opens the SQL connection for DBPath into RS_IOpendatabase.
                ' That single connection is reused for all deletes in the loop.
                bStatus = OpenDBConnectionEx(RS_IOpendatabase, DBPath)
                If bStatus Then
                    For i = 0 To UBound(SizeArray)
                        ' The same blank-entry rule as the MDB branch applies, which stops a lone
                        ' "%" pattern from matching every row.
                        If Not (Trim(SizeArray(i)) = "") Then
                            SubStringToDelete = SizeArray(i) & "%"

                            ' Same mapping from report ID to tables as the MDB branch. Here every
                            ' table name has _dataHandler.Gstr_TableTimeStamp put in front of it
                            ' inside the brackets. For example, a prefix of T1_ gives
                            ' [T1_tblUserGroups-Folders].
                            If ReportID = "Report222" Then
                                ' The third argument is built from a fixed text followed by the
                                ' local computer name from My.Computer.Name, and is passed the
                                ' same way in every call.
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report211" Then
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report223" Then
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder/File Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolder/FilePath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report212" Then
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder/File Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolder/FilePath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report213" Then
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report214" Then
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report224" Then
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolderPath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report215" Then
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder/File Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolder/FilePath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf ReportID = "Report225" Then
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder/File Path] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity]", "NTFSSecurityAuditor-" & My.Computer.Name, "[SecFolder/FilePath] like " & DatabaseHelpers.Quotes(SubStringToDelete))
                                DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                            ElseIf IsSearchReport Then
                                If Not IsAuditReport Then
                                    ' The property and security tables of a search task are
                                    ' removed before its status rows, the same order used for
                                    ' every report type.
                                    DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" + DatabaseHelpers.Quotes(ReportName))
                                    DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" + DatabaseHelpers.Quotes(ReportName))
                                    DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                                Else
                                    DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" + DatabaseHelpers.Quotes(ReportName))
                                    DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security]", "NTFSSecurityAuditor-" & My.Computer.Name, "[TaskName]=" + DatabaseHelpers.Quotes(ReportName))
                                    DatabaseHelpers.ZapSQLTableWithConnection(RS_IOpendatabase, "[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "[Folder Path] like " & DatabaseHelpers.Quotes(SubStringToDelete) & " And ReportName = " & DatabaseHelpers.Quotes(ReportID))
                                End If
                            End If
                        End If
                    Next
                    ' On the success path, the SQL connection is closed once after all prefixes
                    ' have been handled.
                    CloseDBConnectionEx(RS_IOpendatabase)
                End If
            End If
        Catch ex As Exception
            ' No transaction is opened here, so deletes already issued before an error stay done.
            ' The error is logged but not rethrown, so the caller cannot tell the purge stopped
            ' partway.
            WriteToLog(Err.Number, Err.Description, "reports", "PurgeReportEntries")
            ' The back-end setting is checked again so that only the connection that was actually
            ' used gets released.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' CN_Access is still Nothing if the error happened before CreateObject, so it is
                ' checked before its State is read.
                If Not CN_Access Is Nothing Then
                    ' Close is called only when State shows the connection open, so a connection
                    ' that failed to open is not closed a second time.
                    If CN_Access.State Then CN_Access.Close()
                End If
                ' The reference is dropped so the COM connection object can be released.
                CN_Access = Nothing
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Closes the SQL connection that was left open when an error interrupted the loop
                ' before the normal close.
                CloseDBConnectionEx(RS_IOpendatabase)
            End If
        End Try

    End Sub

End Class
