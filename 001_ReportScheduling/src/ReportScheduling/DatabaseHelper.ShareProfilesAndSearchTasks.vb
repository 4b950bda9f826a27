' Reads the shares, folders and accounts saved with search tasks, the shares of saved share
' profiles, and writes scheduled-report settings and report criteria. The readers build a
' back-end-specific database and table name, then pass a parameterised query to ReadReportColumn,
' which collects one field through QueryReportDb's recordset callback. Share-profile calls each
' get a fresh store from NewShareProfileStore. SaveScheduledReport and SaveReportCriteria write
' with ADO, either through their own connection or through one the caller has opened, and
' SaveReportCriteria then replaces the report's entry in the caller's cache.
Namespace ReportScheduling
''' <summary>
''' Share profiles (004's ShareProfile store), the shares and accounts saved with a search task,
''' and the SQL Server half of saving a report's account list.
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>One column of every row a query returns from a Power Search / report database.</summary>
    Friend Function ReadReportColumn(ByVal strDB As String, ByVal strSQL As String, ByVal strField As String, ByVal ParamArray values() As String) As List(Of String)
        ' The list is filled only inside the callback, so it stays empty when QueryReportDb never
        ' hands a recordset over.
        Dim result As New List(Of String)
        QueryReportDb(strDB, strSQL, values, "ReadReportColumn",
            Sub(rs As Object)
                While rs IsNot Nothing AndAlso Not rs.EOF
                    ' Appending "" turns a Null field into an empty string, so CStr never fails on
                    ' a Null value.
                    result.Add(CStr(rs(strField).Value & ""))
                    rs.MoveNext()
                End While
            End Sub)
        Return result
    End Function

    ''' <summary>Power Search database of the active back end.</summary>
    Private Function PowerSearchDb() As String
        ' The MDB back end takes the database name from DbName; every other back end takes it from
        ' SingleSQLDbName.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then Return GObj_DataHandler.DbName("Power Search")
        Return GObj_DataHandler.SingleSQLDbName("Power Search")
    End Function

    ''' <summary>Shares, folders and files saved with a search task (tblSharedFoldersList [Folder Path]).</summary>
    Public Sub GetSavedSearchShareFolderList(ByVal strTaskName As String, ByRef lstFolders As List(Of String))
        ' Because the list is ByRef, a caller's Nothing is replaced. Clearing it drops earlier
        ' contents, so the list holds only this task's entries.
        If lstFolders Is Nothing Then lstFolders = New List(Of String)
        lstFolders.Clear()
        ' On MDB the table has no prefix. Otherwise the GetTableResName prefix is joined on, e.g.
        ' prefix "PS" gives [PStblSharedFoldersList].
        Dim strPrefix As String = If(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, "", GObj_DataHandler.GetTableResName("Power Search"))
        ' The task name is bound to the "?" placeholder as a value and is not joined into the SQL
        ' text.
        lstFolders.AddRange(ReadReportColumn(PowerSearchDb(), "Select [Folder Path] from [" & strPrefix & "tblSharedFoldersList] where [TaskName] = ?", "Folder Path", strTaskName))
    End Sub

    ''' <summary>
    ''' Accounts saved with a search task: tblAccountsList on Access, PowerSearchtblAccountsList on
    ''' SQL Server (the tables the search wizard writes), by TaskName.
    ''' </summary>
    Public Function GetSelectedAccountsForSearch(ByVal strTaskName As String) As List(Of String)
        ' Unlike the folder list, the SQL table name here is a fixed string and is not built from
        ' GetTableResName.
        Dim strTable As String = If(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, "[tblAccountsList]", "[PowerSearchtblAccountsList]")
        Return ReadReportColumn(PowerSearchDb(), "Select [Account Name] from " & strTable & " where [TaskName] = ?", "Account Name", strTaskName)
    End Function

    ''' <summary>004's share-profile store, set up with the program's data folder and error log.</summary>
    Private Function NewShareProfileStore() As NTFSAuditorDomainScanner.ShareProfile
        Dim objShareProfile As New NTFSAuditorDomainScanner.ShareProfile
        ' The data folder comes from CurrentPath("", False) and the log file from
        ' CurrentPath(name, True); each call returns a newly set-up store.
        objShareProfile.AppPath = NTFSAuditorCommon.mGlob.CurrentPath("", False)
        objShareProfile.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
        Return objShareProfile
    End Function

    ''' <summary>The shares of a saved share profile (empty when it cannot be read).</summary>
    Public Function GetSavedShareFolders(ByVal strProfileName As String, ByRef lstShares As List(Of NTFSAuditorCommon.ShareDomainWrapper)) As Boolean
        Try
            If lstShares Is Nothing Then lstShares = New List(Of NTFSAuditorCommon.ShareDomainWrapper)
            ' The result is GetProfileDetails' own return value. Any exception is logged with the
            ' Err number and description and gives False.
            Return NewShareProfileStore().GetProfileDetails(strProfileName, lstShares)
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "GetSavedShareFolders")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills a combo with the saved share profiles behind a "--Select a Profile--" placeholder
    ''' (EMPTY_PROFILE alone when there are none) and selects the first item, as
    ''' LoadSavedAccountProfiles does for account profiles.
    ''' </summary>
    Public Sub LoadSavedShareProfiles(ByRef objComboBox As ComboBox)
        Dim lstProfiles As New List(Of String)
        ' The Finally block puts the default cursor back even when loading throws.
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Clearing first keeps a reload from duplicating entries.
            objComboBox.Items.Clear()
            NewShareProfileStore().GetSavedShareProfile(lstProfiles)
            If lstProfiles.Count > 0 Then
                ' The placeholder carries ItemData -1 and sits at index 0, ahead of the profile
                ' names, which are added as plain strings.
                objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("--Select a Profile--", -1))
                For Each Profile As String In lstProfiles
                    objComboBox.Items.Add(Profile)
                Next
            Else
                objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(EMPTY_PROFILE, -1))
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "LoadSavedShareProfiles")
        Finally
            ' After an exception the combo may be empty, and setting SelectedIndex to 0 on an
            ' empty combo throws, hence the count check.
            If objComboBox.Items.Count > 0 Then objComboBox.SelectedIndex = 0
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' SQL Server half of SaveAccountsListForScanProfile: replaces the report's rows of the
    ''' built-in reports' account list ([BRtblAccountsList]).
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQL(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' Delegates to the Power Export routine, passing the Reports table prefix as the table
        ' prefix.
        SaveAccountsListForScanProfilePowerExport(objListView, strTaskName, strReportID, strDBName, GObj_DataHandler.GetTableResName("Reports"))
    End Sub
    ''' <summary>
    ''' One report of a task into tblScheduledReports of TempScheduleInfo (its prefixed table on SQL Server) with the export settings of
    ''' the wizard objForm (Power Export or Archive Export: its GetEmailAddress resolves the addresses).
    ''' </summary>
    Friend Sub SaveScheduledReport(ByVal objForm As Object, ByVal objSettings As ReportExportSettings, ByVal strDefaultPrinter As String, ByRef mszReportName As String, ByRef blnSend As Boolean, ByRef blnisBothReports As Boolean, Optional ByRef mszFileName As String = "", Optional ByRef mvTitle As Object = Nothing)
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        ' On SQL Server the rows go to the TempScheduleInfo database's prefixed table ([InfotblScheduledReports]).
        Dim blnSQL As Boolean = ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL
        ' Example: on SQL Server with prefix "Info", the row goes to [InfotblScheduledReports] in
        ' the single SQL database.
        Dim strDb As String = If(blnSQL, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"), GObj_DataHandler.DbName("TempScheduleInfo"))
        Dim strTable As String = "[" & If(blnSQL, GObj_DataHandler.GetTableResName("TempScheduleInfo"), "") & "tblScheduledReports]"
        adoCon = CreateObject("ADODB.Connection")
        ' The connection is opened by OpenDBConnectionEx on SQL and by mGlob.OpenConnection
        ' otherwise, and the matching close runs at the end. If opening fails, nothing is written.
        If If(blnSQL, OpenDBConnectionEx(adoCon, strDb), NTFSAuditorCommon.mGlob.OpenConnection(adoCon, strDb)) Then
            adoRs = CreateObject("ADODB.Recordset")
            ' "where 1=2" returns no rows, giving an empty, updatable recordset that serves only
            ' for AddNew.
            If NTFSAuditorCommon.mGlob.OpenRecordSet(adoRs, "Select * from " & strTable & " where 1=2", adoCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic) Then
                ' For both reports, a default row is added only when none exists for the name, and
                ' an existing row is kept as it is. The other branch deletes the row and rewrites
                ' it from the settings.
                If blnisBothReports Then
                    Dim strsql As String
                    strsql = "Select [Report Name] from " & strTable & " where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(mszReportName)
                    ' HasData runs its own query against strDb, separately from adoCon.
                    If Not DatabaseHelper.HasData(strsql, strDb) Then
                        adoRs.AddNew()
                        adoRs("Report Name") = mszReportName
                        adoRs("Export") = "Y"
                        ' The defaults are: export as HTML into the Export folder, zipped, with no
                        ' printing and no e-mail.
                        adoRs("Export Path") = mGlob.CurrentPath("Export", True)
                        adoRs("Export Format") = "HTML"
                        adoRs("Print") = "N"
                        adoRs("Printer") = strDefaultPrinter
                        adoRs("Email") = "N"
                        adoRs("Email Format") = "HTML"
                        adoRs("Mail Subject") = "Reports generated by NTFS Security Auditor"
                        adoRs("Mail Body") = "Please find the attached report generated by NTFS Security Auditor"
                        adoRs("Is Zip") = "Y"
                        ' File Name and Report Title are set only when blnSend is False; otherwise
                        ' the new row gets no value for them.
                        If Not blnSend Then
                            adoRs("File Name") = mszFileName
                            adoRs("Report Title") = mvTitle
                        End If
                        adoRs.Update()
                    End If
                Else
                    Dim ArryAddresses As New List(Of String)
                    Dim strSendIDs As String = String.Empty
                    Dim strSendID As String
                    ' objForm is late-bound, so it only needs a GetEmailAddress method that
                    ' returns a list of strings.
                    ArryAddresses = objForm.GetEmailAddress(objSettings.SentAddress)
                    ' Deleting before AddNew leaves at most one row per report name from this
                    ' branch.
                    adoCon.Execute("Delete from " & strTable & " where [Report Name] = " & NTFSAuditorCommon.mGlob.Quotes(mszReportName))
                    adoRs.AddNew()
                    adoRs("Report Name") = mszReportName
                    adoRs("Export") = IIf(objSettings.ExportReport = True, "Y", "N")
                    adoRs("Print") = IIf(objSettings.PrintReport = True, "Y", "N")
                    adoRs("Export Path") = objSettings.ExportPath
                    adoRs("Export Format") = objSettings.ExportFormat
                    adoRs("Printer") = objSettings.PrinterName
                    adoRs("Email") = IIf(objSettings.EmailReport = True, "Y", "N")
                    adoRs("Email Format") = objSettings.EmailFormat
                    adoRs("Display Name") = objSettings.DisplayName
                    If ArryAddresses.Count > 0 Then
                        ' Each address gets a leading ";", e.g. {"a","b"} gives ";a;b", and the
                        ' start check then yields "a;b". A trailing empty address, as in {"a",""},
                        ' gives ";a;", which the end check trims.
                        For Each strSendID In ArryAddresses
                            strSendIDs = strSendIDs & ";" & strSendID
                        Next
                        If strSendIDs.EndsWith(";") Then
                            strSendIDs = strSendIDs.Remove(strSendIDs.Length - 1, 1)
                        End If
                        If strSendIDs.StartsWith(";") Then
                            strSendIDs = strSendIDs.Remove(0, 1)
                        End If
                    Else
                        ' With no resolved addresses, the raw SentAddress text is stored
                        ' unchanged.
                        strSendIDs = objSettings.SentAddress
                    End If
                    adoRs("To Address") = strSendIDs
                    ' Sender, subject, body and server come from the global mGlob values, not from
                    ' objSettings.
                    adoRs("From Address") = NTFSAuditorCommon.mGlob.strfromaddress
                    adoRs("Mail Subject") = NTFSAuditorCommon.mGlob.strmailsubject
                    adoRs("Mail Body") = NTFSAuditorCommon.mGlob.strmailbody
                    adoRs("SMTP Server") = NTFSAuditorCommon.mGlob.strmailserver
                    If objSettings.IsZip Then
                        adoRs("Is Zip") = "Y"
                    Else
                        adoRs("Is Zip") = "N"
                    End If
                    If Not blnSend Then
                        adoRs("File Name") = mszFileName
                        adoRs("Report Title") = mvTitle
                    End If
                    adoRs.Update()
                    ' This line is reached only after Update returns, so a failed write leaves the
                    ' settings marked dirty.
                    objSettings.IsDirty = False
                End If
                NTFSAuditorCommon.mGlob.CloseRecordset(adoRs, True)
            End If
            If blnSQL Then CloseDBConnectionEx(adoCon) Else NTFSAuditorCommon.mGlob.CloseConnection(adoCon)
        End If
    End Sub
    ''' <summary>
    ''' The criteria of a report (tblCriteria1, tblCriteria2, tbltCustomList of TempScheduleInfo; table =
    ''' the SQL back end's table prefix) and its description into the wizard's cache colCache.
    ''' </summary>
    Friend Sub SaveReportCriteria(ByRef ConnectionObject As Object, ByRef ReportID As String, ByRef Criteria As Object, ByRef UseCriteria As Boolean, ByRef CriteriaDesc As String, ByVal table As String, ByVal colCache As Collection, Optional ByRef Criteria2 As Object = Nothing, Optional ByRef CustomList As Object = Nothing)
        ' Every failing statement is skipped and the next one runs. Removing a cache key that does
        ' not exist relies on this.
        On Error Resume Next
        'Saves the criteria set up for a report in tblCriteria1, tblCriteria2 and tbltCustomList.

        Dim Cnt1Max As Short, Cnt2Max As Short, PosPipe As Short, TextMain As String
        Dim TagMain As String, RecCount As Short

        Dim AuditCriteria As New ReportExportSettings

        ' State 0 means the connection is closed; nothing is saved and the cache stays unchanged.
        If ConnectionObject.state = 0 Then Exit Sub
        ' With UseCriteria, both counts stay 0, so only element 0 can be inserted, and old rows
        ' are not deleted, so the HasData checks keep existing rows.
        If UseCriteria Then
            Cnt1Max = 0
            Cnt2Max = 0
        Else
            ' Example: a Criteria array indexed 0 to 2 gives 2, and the loop inserts three rows
            ' after the old ones are deleted.
            Cnt1Max = UBound(Criteria)
            If Not IsNothing(Criteria2) Then
                Cnt2Max = UBound(Criteria2)
            End If
            ' These statements return no rows (adExecuteNoRecords).
            ConnectionObject.Execute("Delete from [" & table & "tblCriteria1] where [ReportID] = " & Quotes(ReportID), , adExecuteNoRecords)
            ConnectionObject.Execute("Delete from [" & table & "tblCriteria2] where [ReportID] = " & Quotes(ReportID), , adExecuteNoRecords)
        End If

        ' HasData queries the DbName("TempScheduleInfo") database rather than ConnectionObject.
        ' After the delete above it finds no rows, so the insert runs.
        If Not HasData("Select [Criteria1] from [" & table & "tblCriteria1] where ReportID = " & Quotes(ReportID), GObj_DataHandler.DbName("TempScheduleInfo")) Then
            For RecCount = 0 To Cnt1Max
                ConnectionObject.Execute("Insert into [" & table & "tblCriteria1] ([ReportID], [Criteria1]) values(" & Quotes(ReportID) & "," & Quotes(Criteria(RecCount)) & ")", , adExecuteNoRecords)
            Next RecCount
        End If

        If Not IsNothing(Criteria2) Then
            ' An empty first entry skips tblCriteria2 entirely; when not using UseCriteria, its
            ' rows stay deleted.
            If Criteria2(0) <> "" Then
                If Not HasData("Select [Criteria2] from [" & table & "tblCriteria2] where ReportID = " & Quotes(ReportID), GObj_DataHandler.DbName("TempScheduleInfo")) Then
                    For RecCount = 0 To Cnt2Max
                        ConnectionObject.Execute("Insert into [" & table & "tblCriteria2] ([ReportID],[Criteria2]) values(" & Quotes(ReportID) & "," & Quotes(Criteria2(RecCount)) & ")", , adExecuteNoRecords)
                    Next RecCount
                End If
            End If
        End If

        If Not IsNothing(CustomList) Then
            ' CustomList rows are replaced whenever its first entry is non-empty, whether or not
            ' UseCriteria is set.
            If CustomList(0) <> "" Then
                ConnectionObject.Execute("Delete from [" & table & "tbltCustomList] where ReportID = " & Quotes(ReportID), , adExecuteNoRecords)
                For RecCount = 0 To UBound(CustomList)
                    ' Each entry is split at its first pipe, e.g. "Docs|F1" gives NodeText "Docs"
                    ' and NodeTag "F1". Any further pipes stay in the tag.
                    PosPipe = InStr(CustomList(RecCount), "|")
                    TextMain = Mid(CustomList(RecCount), 1, PosPipe - 1)
                    TagMain = Mid(CustomList(RecCount), PosPipe + 1)
                    ConnectionObject.Execute("Insert into [" & table & "tbltCustomList] ([ReportID],[NodeText],[NodeTag]) values(" & Quotes(ReportID) & "," & Quotes(TextMain) & "," & Quotes(TagMain) & " )", , adExecuteNoRecords)
                Next RecCount
            End If
        End If

        ' The cache entry is a new settings object that carries only the report ID and the
        ' description.
        AuditCriteria.ReportName = ReportID
        AuditCriteria.CriteriaDesc = CriteriaDesc

        Err.Clear()
        ' Collection.Add raises an error on a duplicate key, so any old entry is removed first;
        ' clearing Err keeps an error from a missing key out of what follows.
        colCache.Remove(ReportID)
        Err.Clear()
        colCache.Add(AuditCriteria, ReportID)
        'UPGRADE_NOTE: Object AuditCriteria may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        AuditCriteria = Nothing
    End Sub
End Module
End Namespace
