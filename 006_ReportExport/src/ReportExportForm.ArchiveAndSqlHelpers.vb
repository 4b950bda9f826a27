' Exports report data to CSV files or through a report viewer, records each archived export in the
' archive history database, and provides helpers for opening and closing SQL Server connections
' and for dropping task tables. Data reaches the exporters either as a DataTable or as a recordset
' opened from a query on the configured connection. BackEndDatabase decides whether the local ADO
' database or the SQL back end is used, and the same test picks the matching open and close
' helpers. Failures are written to the error log rather than propagated, so callers see them only
' as a False or default result.
Imports System.IO
Imports NTFSAuditorCommon

Partial Friend Class ReportExportForm
    Inherits Form

#Region "Declaration Section"

    ''' <summary>
    ''' Integer-backed report categories, where zero is the unknown value.
    ''' </summary>
    Private Enum BuiltinReportCategory As Integer
        BuiltinReportCategory_Unknown = 0
        BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
        BuiltinReportCategory_PERMISSIONS_REPORTS = 2
    End Enum

    Public Enum EvalType As Integer
        VSSEvalTypeExpired = 0
        VssEvalTypeEval = 1
        VssEvalTypeFull = 2
        VssEvalTypeFullFeature = 3
        VssEvalTypeCorporate = 4
    End Enum

#End Region

#Region "Functions"

    ''' <summary>
    ''' Writes objtable to "&lt;Filepath&gt;\&lt;reportitle&gt;.CSV" in this order: a quoted title
    ''' and timestamp line, blank lines, a quoted header, then one quoted line per row. For example,
    ''' Filepath "C:\Out" and reportitle "Perms" give "C:\Out\Perms.CSV". It returns True after the
    ''' rows are written; on any exception it logs and returns the default False.
    ''' </summary>
    Public Function ExportasCSVUsingdatatable(ByVal reportitle As String, ByVal Filepath As String, ByVal objtable As System.Data.DataTable) As Boolean

        Dim strFileNamePath As String = String.Empty
        Dim lngFileNum As Long = 0
        Try

            lngFileNum = FreeFile()

            strFileNamePath = Filepath & "\" & reportitle & ".CSV"

            ' Dir returns an empty string when no file matches, even among read-only, hidden or
            ' system files, and only then is the file created empty through the FreeFile handle.
            If Len(Dir(strFileNamePath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                FileOpen(lngFileNum, strFileNamePath, OpenMode.Output)
                FileClose(lngFileNum)
            End If

            ' A StreamWriter built from a path overwrites any existing contents, so a repeated
            ' export replaces the previous CSV instead of appending to it.
            Using objStrmWr As New StreamWriter(strFileNamePath)

                ' The timestamp uses the current culture's date format, so the second field
                ' changes with regional settings.
                objStrmWr.WriteLine(DoubleQuotes("NTFS Security Auditor v2.0") & Space(1) & "," & Space(1) & DoubleQuotes(Date.Now.ToString()))
                ' WriteLine of vbCrLf writes the CR LF and then a line terminator, which leaves
                ' two empty lines between the title and the header.
                objStrmWr.WriteLine(vbCrLf)

                Dim MyColumnnames As String = String.Empty
                For Each Col As System.Data.DataColumn In objtable.Columns
                    ' Each column name is wrapped by DoubleQuotes and followed by a comma, so
                    ' three columns A, B, C build "A","B","C", and the comma after C is removed
                    ' below.
                    MyColumnnames += DoubleQuotes(Col.ColumnName) + ","
                Next

                ' The header loses its trailing comma here. Each data line below loses its
                ' own in the same way.
                If MyColumnnames.EndsWith(",") Then
                    MyColumnnames = MyColumnnames.Remove(MyColumnnames.Length - 1, 1)
                End If

                objStrmWr.WriteLine(MyColumnnames)

                Dim i As Integer
                Dim j As Integer
                Dim colList As String
                For i = 0 To objtable.Rows.Count - 1
                    colList = String.Empty
                    For j = 0 To objtable.Columns.Count - 1
                        Dim strCellValue As String = String.Empty
                        ' A DBNull cell converts to an empty string here, so it is written as an
                        ' empty quoted field.
                        strCellValue = objtable.Rows(i).Item(j).ToString()
                        ' Only the CR LF pair is replaced with a space. A lone CR or LF stays in
                        ' the value.
                        If strCellValue.Contains(vbCrLf) Then
                            strCellValue = strCellValue.Replace(vbCrLf, Space(1))
                        End If
                        ' Commas inside a value become spaces rather than being escaped, so a cell
                        ' holding "a,b" is written as "a b" in quotes.
                        If strCellValue.Contains(",") Then
                            strCellValue = strCellValue.Replace(",", Space(1))
                        End If
                        colList = colList + DoubleQuotes(strCellValue) + ","
                    Next
                    ' With zero columns colList stays empty, and each row is written as an empty
                    ' line.
                    If colList.EndsWith(",") Then
                        colList = colList.Remove(colList.Length - 1, 1)
                    End If
                    objStrmWr.WriteLine(colList)
                Next

                objStrmWr.Close()
            End Using
            FileClose(lngFileNum)
            ExportasCSVUsingdatatable = True

        Catch ex As Exception
            ' Logs under the "Schedule" module name. The function then returns its default value,
            ' False.
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ExportasCSVUsingdatatable", "")
        End Try
    End Function

    ''' <summary>
    ''' This appends one row to tblArchiveHistory in the data folder's Archive.src, where the
    ''' Archive Manager reads it. Any failure is logged and the row is skipped.
    ''' </summary>
    Private Sub SaveArchiveHistory(ByVal strReportName As String, ByVal strFolderPath As String, ByVal strDomainName As String, ByVal strReportType As String, ByVal strExportedDate As String, ByVal strSourceName As String)
        Dim objAppConnection As Object = Nothing
        Dim objAppRecordSet As Object = Nothing
        Dim strQuery As String = String.Empty
        Dim strReportCategory As String = String.Empty
        Dim strInternalReportName As String = String.Empty

        Try
            'Archive history based upon report category
            GetRootCategory_For_StandardReports(strReportName.ToString, strInternalReportName)
            ' The category lookup takes the internal name that the first call produces, so these
            ' two calls must stay in this order.
            GetCategoryForReports(strInternalReportName.ToString, strReportCategory)
            If OpenConnection(objAppConnection, mGlob.CurrentPath("Archive.src", True)) Then
                strQuery = "Select * from [tblArchiveHistory]"
                ' The full-table select only supplies an updatable recordset. AddNew followed by
                ' Update appends exactly one row without reading the existing ones.
                If OpenRecordSet(objAppRecordSet, strQuery, objAppConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then
                    objAppRecordSet.AddNew()
                    'Adding Values 
                    objAppRecordSet("Archive Name").Value = _taskName.ToString
                    objAppRecordSet("ServerReportName").Value = strReportName.ToString
                    objAppRecordSet("ExportPath").Value = strFolderPath.ToString
                    objAppRecordSet("ReportName").Value = strInternalReportName.ToString
                    objAppRecordSet("ReportCategory").Value = strReportCategory.ToString
                    objAppRecordSet("Exported Date").Value = strExportedDate.ToString
                    objAppRecordSet("Source Name").value = strSourceName.ToString
                    objAppRecordSet.Update()
                    ' The export settings file lists each archived report for the comparison wizard's server pickers.
                    SaveExportSettings(strReportName, strFolderPath, "", "", strInternalReportName, "")

                End If
            End If


        Catch ex As Exception
            ' The log entry is tagged "MaintainHistoryInMDB", not with this method's name.
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "MaintainHistoryInMDB", "")
        Finally
            ' Runs on success and on failure. It closes the recordset before its connection.
            If Not objAppRecordSet Is Nothing Then
                Call CloseRecordset(objAppRecordSet, True)
            End If
            If Not objAppConnection Is Nothing Then
                Call CloseConnection(objAppConnection)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only for the seven listed report names. Any other value, including an empty
    ''' string, returns False.
    ''' </summary>
    Public Function IsOnlyDomainReport(ByVal reportname As String) As Boolean
        Try
            Select Case reportname
                Case "Report1",
                     "Report2",
                     "Report3",
                     "Report4",
                     "Report5",
                     "Report6",
                     "Report7"
                    Return True
                Case Else
                    Return False
            End Select

        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "IsOnlyDomainReport", "")
        End Try
    End Function

    ''' <summary>
    ''' Opens strConnString, runs strReportSP into a client-side, read-only, forward-only recordset,
    ''' and loads it into the report viewer. It then exports to strExportPath. The format "Archive"
    ''' means a CSV export with no header lines, and any other format is passed through unchanged.
    ''' It returns True only when the viewer loaded and the export was started, and printing is
    ''' optional when strPrintData is "Y".
    ''' </summary>
    Private Function ShowReportViewer(ByVal strReportName As String, ByVal strReportSP As String, ByVal strConnString As String, ByVal strExportPath As String, ByVal strFormat As String, ByVal strAppPath As String, ByVal strPrintData As String, ByVal strPrinterName As String, Optional ByVal strFullPageCount As String = "") As Boolean
        Dim objConn As Object = Nothing
        Dim objRst As Object = Nothing
        Dim hReport As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim strPageNumber As String = ""
        ' Set to False first, so the early exit on an empty query returns False.
        ShowReportViewer = False

        Try

            If ISEmpty(strReportSP) Then
                Exit Function
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor 'Set hour glass
            If OpenConnection(objConn, strConnString) Then
                Err.Clear()
                If OpenRecordSet(objRst, strReportSP, objConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                    hReport = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", "NTFSSecurityAuditor", Application.StartupPath, ApplicationPath("NTFSSecurityAuditorErrorLog.Log"), False, "", 0, False, False, True, False)

                    ' Header lines are added only for exports that are not archives, so archived
                    ' CSV files hold just the record data.
                    If strFormat <> "Archive" Then
                        hReport.AddReportHeader("Report Name", strReportName)
                        If Not ISEmpty(strAppPath) Then
                            hReport.AddReportHeader("Source", strAppPath)
                        End If
                    End If
                    ' These replacements run after the headers are added, so the header keeps the
                    ' original name and only the file name changes: "Perms: a/b=c" becomes "Perms-
                    ' a-b-c".
                    strReportName = strReportName.Replace(":", "-")
                    strReportName = strReportName.Replace("/", "-")
                    strReportName = strReportName.Replace("=", "-")
                    If hReport.CreateReportUsingRecordSet(objRst) Then

                        If hReport.LoadReportViewer Then
                            If strFormat = "Archive" Then
                                hReport.Export(strExportPath, strReportName, "CSV", True, "")
                            Else
                                hReport.Export(strExportPath, strReportName, strFormat, True, "")
                            End If
                            ShowReportViewer = True
                        End If

                        ' Printing depends only on the report being created, not on the viewer
                        ' loading, and it is given an empty page number.
                        If strPrintData = "Y" Then
                            hReport.PrintReportData(strPrinterName, strPageNumber, strReportName, strFormat, True, False, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)
                        End If
                    End If
                End If

                Call CloseRecordset(objRst, True)
            End If

            Call CloseConnection(objConn)
        Catch
            ' A bare Catch logs under the tag "ShowReportViewer_BACk" and forces the result to
            ' False.
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ShowReportViewer_BACk", "")
            ShowReportViewer = False
        Finally
            hReport = Nothing

            ' On the error path the recordset and connection may still be open, so any reference
            ' that is not Nothing is closed here as well.
            If Not objRst Is Nothing Then
                Call CloseRecordset(objRst, True)
            End If

            If (Not objConn Is Nothing) Then
                Call CloseConnection(objConn)
            End If
        End Try
    End Function

    Public Function ISCustomExport(ByVal reportname As String) As Boolean
        Try
            Select Case reportname
                Case "List of permiss"
            End Select

        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ISCustomExport", "")
        End Try
    End Function

    '***********************************************************************
    '* Procedure		:	[Public] OpenSQLConnection
    '*					:	
    '* Purpose			:	This procedure will be used to open the connection of the SQL database
    '* Inputs			:	ByRef objConnectionObject
    '************************************************************************
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean
        Dim sqlconStringbuilder As System.Data.SqlClient.SqlConnectionStringBuilder = New System.Data.SqlClient.SqlConnectionStringBuilder
        Dim strConnectionString As String = String.Empty

        ' Stays False until Open succeeds. The caller's ByRef variable receives the new connection
        ' object even when Open then throws.
        OpenSQLConnection = False

        Try
            ' A CurrentAuthMode of SQL authentication uses a SQL Server login and Windows
            ' authentication uses integrated Windows security. Any other value leaves the
            ' connection string empty, so Open throws, the error is logged and False is
            ' returned.
            If (CurrentAuthMode = AuthenticationMode.SQLAuthentication) Then
                strConnectionString = "Data Source=" & SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & SQLServerUserName & ";Password=" & SQLServerUserPassword
            ElseIf (CurrentAuthMode = AuthenticationMode.WindowsAuthentication) Then
                ' For example, server "SRV" with the default database gives "Data
                ' Source=SRV;Initial Catalog=Master;Integrated Security=SSPI".
                strConnectionString = "Data Source=" & SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
            End If

            objConnectionObject = New SqlClient.SqlConnection(strConnectionString)

            objConnectionObject.Open()
            OpenSQLConnection = True

        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "OpenSQLConnection", "")
            OpenSQLConnection = False
        Finally
            sqlconStringbuilder = Nothing
        End Try

    End Function

    '***********************************************************************
    '* Procedure		:	[Public] CloseSQLConnection
    '*					:	
    '* Purpose			:	This procedure will be used to close the connection of the SQL database
    '* Inputs			:	ByRef objConnectionObject
    '************************************************************************
    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean
        ' Returns True only when an open connection was closed. Nothing or an already closed
        ' connection gives False without raising an error.
        CloseSQLConnection = False

        Try
            If Not objConnectionObject Is Nothing AndAlso objConnectionObject.State = ConnectionState.Open Then
                objConnectionObject.Close()
                CloseSQLConnection = True
            End If

        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CloseSQLConnection", "")
            CloseSQLConnection = False
        Finally
            ' The caller's reference is cleared in Finally, so it is cleared even when Close
            ' threw.
            If SetNothing Then
                objConnectionObject = Nothing
            End If
        End Try
    End Function

    '***********************************************************************
    '* Procedure		:	DropSQLTables
    '* Type				:	Function
    '* Input			:	
    '* Output			:	
    '* Purpose			:	Drop SQL database's table
    '*					:	
    '************************************************************************/
    Public Function DropTaskSQLTables_test(ByVal strDatabase As String) As Boolean
        ' Acts only when the back end is SQL. It selects every sys.objects name that starts with
        ' the current Gstr_TableTimeStamp prefix and drops each as a dbo table; a prefix "T1"
        ' gives the pattern 'T1%'.
        Dim objConn As Object = Nothing
        Dim objRst As Object = Nothing
        Dim strQuery As String = String.Empty

        Try
            ' If sql database
            If (BackEndDatabase = DatabaseKind.SQL) Then
                If OpenDBConnectionEx(objConn, strDatabase) Then
                    strQuery = "Select name from sys.objects where name like " & Quotes(_dataHandler.Gstr_TableTimeStamp & "%")
                    If OpenRecordsetEx(objConn, objRst, strQuery) = True Then
                        ' One DROP statement is executed per name while the recordset is still
                        ' being read forward.
                        While (Not objRst.Eof)
                            objConn.Execute("Drop table [dbo]. [" & objRst("name").Value & "]")
                            objRst.MoveNext()
                        End While
                    End If
                    CloseRecordsetEx(objRst)
                End If
                CloseDBConnectionEx(objConn)
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "DropSQLTables", "")
            ' Cleanup runs here only on the error path. On success the helpers inside the Try have
            ' already closed both objects.
            CloseRecordsetEx(objRst)
            CloseDBConnectionEx(objConn)
        End Try
    End Function

    ''' <summary>
    ''' Matches the table-dropping logic above, but its cleanup is in Finally, so the close helpers
    ''' are also called after a successful run for any reference that is not Nothing.
    ''' </summary>
    Public Function DropTaskSQLTablesNew(ByVal strDatabase As String) As Boolean
        Dim objConn As Object = Nothing
        Dim objRst As Object = Nothing
        Dim strQuery As String = String.Empty

        Try
            ' If sql database
            If (BackEndDatabase = DatabaseKind.SQL) Then
                If OpenDBConnectionEx(objConn, strDatabase) Then
                    strQuery = "Select name from sys.objects where name like " & Quotes(_dataHandler.Gstr_TableTimeStamp & "%")
                    If OpenRecordsetEx(objConn, objRst, strQuery) = True Then
                        While (Not objRst.Eof)
                            objConn.Execute("Drop table [dbo]. [" & objRst("name").Value & "]")
                            objRst.MoveNext()
                        End While
                    End If
                    CloseRecordsetEx(objRst)
                End If
                CloseDBConnectionEx(objConn)
            End If
        Catch ex As Exception
            ' Logs under the tag "DropSQLTables", the same tag the method above uses.
            WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "DropSQLTables", "")
        Finally
            If Not objRst Is Nothing Then
                CloseRecordsetEx(objRst)
            End If
            If Not objConn Is Nothing Then
                CloseDBConnectionEx(objConn)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the three "Y" flags from the first row of the folder permission report options table.
    ''' Only blnHideIdenticalPermissions is reset to False first; blnIncludeMembership and
    ''' blnIncludeSid keep the caller's values when no row is found or the read fails.
    ''' </summary>
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByRef blnIncludeMembership As Boolean, ByRef blnIncludeSid As Boolean, Optional ByVal strTaskName As String = "")
        ' Any error jumps to L1, which logs and resumes at L0, so cleanup always runs and nothing
        ' is raised to the caller.
        On Error GoTo L1
        Dim objConn As Object = Nothing
        Dim objRst As Object = Nothing
        Dim strSQL As String = ""
        Dim strCriteria As String = ""
        Dim blnResult As Boolean = False
        Dim bReturn As Boolean = False
        blnHideIdenticalPermissions = False

        ' Either a report ID or a task name is enough to run the lookup. Without a task name,
        ' every row is selected and only the first one is read.
        If Not ISEmpty(strReportID) Or Not ISEmpty(strTaskName) Then
            ' With BackEndDatabase MDB, the local ADO database is used and strResName is
            ' cleared, so the table name has no prefix. Otherwise strResName is prepended
            ' inside the brackets, so "X_" gives "[X_tblFolderPermReportLevelOptions]".
            If (ADConnectionManager.BackEndDatabase = DatabaseKind.MDB) Then
                objConn = CreateObject("ADODB.Connection")
                bReturn = OpenConnection(objConn, strDBFullPath)
                strResName = ""
            Else
                bReturn = OpenDBConnectionEx(objConn, strDBFullPath)
            End If
            If bReturn Then
                strCriteria = Nothing
                strSQL = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "
                If Not ISEmpty(strTaskName) Then
                    If Not ISEmpty(strCriteria) Then
                        strCriteria = " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        ' For a task name "Daily" the query becomes "SELECT * FROM
                        ' [tblFolderPermReportLevelOptions] WHERE [TaskName] = " followed by the
                        ' quoted name.
                        strCriteria = " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If
                strSQL = strSQL & strCriteria
                ' The MDB path opens a server-side, forward-only, read-only ADO recordset, and the
                ' SQL path uses OpenRecordsetEx. The close calls below must use the matching
                ' helper for each path.
                If (ADConnectionManager.BackEndDatabase = DatabaseKind.MDB) Then
                    objRst = CreateObject("ADODB.Recordset")
                    blnResult = OpenRecordSet(objRst, strSQL, objConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer)
                Else
                    blnResult = OpenRecordsetEx(objConn, objRst, strSQL)
                End If

                If blnResult Then
                    If Not objRst.EOF Then
                        ' Any value other than "Y", such as "N" or an empty string, sets the flag
                        ' to False.
                        blnHideIdenticalPermissions = IIf(objRst("Hide Identical Permissions").Value = "Y", True, False)

                        blnIncludeMembership = IIf(objRst("Include Membership").Value = "Y", True, False)

                        blnIncludeSid = IIf(objRst("Include SID").Value = "Y", True, False)
                    End If

                    If (ADConnectionManager.BackEndDatabase = DatabaseKind.MDB) Then
                        Call CloseRecordset(objRst, True)
                    Else
                        CloseRecordsetEx(objRst)
                    End If
                End If

                If (ADConnectionManager.BackEndDatabase = DatabaseKind.MDB) Then
                    Call CloseConnection(objConn)
                Else
                    CloseDBConnectionEx(objConn)
                End If
            End If
        End If
' Reached both after the normal path and through Resume from the error handler. It closes whatever
' is still referenced, using the helper that matches the back end.
L0:
        If Not objRst Is Nothing Then
            If (ADConnectionManager.BackEndDatabase = DatabaseKind.MDB) Then
                Call CloseRecordset(objRst, True)
            Else
                CloseRecordsetEx(objRst)
            End If
        End If
        If Not objConn Is Nothing Then
            If (ADConnectionManager.BackEndDatabase = DatabaseKind.MDB) Then
                Call CloseConnection(objConn)
            Else
                CloseDBConnectionEx(objConn)
            End If
        End If
        Exit Sub
L1:
        ' This error goes through mGlob.WriteToLog instead of the error log file path used by the
        ' other methods.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Resume L0
    End Sub

    ''' <summary>
    ''' Handles the form's Leave event with an empty body, so leaving the form runs no code here.
    ''' </summary>
    Private Sub OnFormLeave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave
    End Sub
#End Region

End Class
