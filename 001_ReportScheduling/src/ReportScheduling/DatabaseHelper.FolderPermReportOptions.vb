Namespace ReportScheduling
''' <summary>
''' Report-level options of the folder permission reports (tblFolderPermReportLevelOptions: hide
''' identical permissions, include membership, include SID, stored as "Y"/"N"), by report and/or
''' task, in a local store or (strResName prefix) on SQL Server.
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>
    ''' Replaces the options row of a report (the local-store half of
    ''' SaveFolderPermBuiltinReportLevelOptionsSQL).
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByVal blnIncludeMemberShip As Boolean, ByVal blnIncludeSID As Boolean)
        ' An empty path or report ID leaves before anything is opened, so no row is ever written
        ' without a ReportID.
        If ISEmpty(strDBFullPath) Or ISEmpty(strReportID) Then Exit Sub
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strTable As String = "[tblFolderPermReportLevelOptions]"
        Try
            ' The MDB back end opens strDBFullPath as a local file. Any other back end passes it
            ' to OpenDBConnectionEx and prefixes the table with strResName, so "Res1" gives
            ' [Res1tblFolderPermReportLevelOptions].
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, strDBFullPath) Then Exit Sub
            Else
                strTable = "[" & strResName & "tblFolderPermReportLevelOptions]"
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, strDBFullPath) Then Exit Sub
            End If
            Dim cmd As Object = CreateObject("ADODB.Command")
            cmd.ActiveConnection = cn
            ' Deleting before the insert keeps at most one row per report ID. Without it, each
            ' save would add another row and the reader would take whichever came first.
            cmd.CommandText = "Delete from " & strTable & " Where [ReportID] = ?"
            ' Type 200 is adVarChar and direction 1 is adParamInput. The ID is bound rather than
            ' spliced into the SQL text.
            cmd.Parameters.Append(cmd.CreateParameter("ReportID", 200, 1, 255, strReportID))
            cmd.Execute()
            rs = CreateObject("ADODB.Recordset")
            ' The "1=2" filter returns no rows, so the recordset only carries the columns for
            ' AddNew. If it fails to open, the delete has already run, so the report then reads
            ' back as all False.
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from " & strTable & " Where 1=2", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then Exit Sub
            rs.AddNew()
            rs("ReportID").Value = strReportID
            ' Each flag is stored as "Y" or "N", which is the form
            ' GetFolderPermBuiltinReportLevelOptions compares against.
            rs("Hide Identical Permissions").Value = IIf(blnHideIdenticalPermissions, "Y", "N")
            rs("Include Membership").Value = IIf(blnIncludeMemberShip, "Y", "N")
            rs("Include SID").Value = IIf(blnIncludeSID, "Y", "N")
            rs.Update()
        Catch ex As Exception
            ' Errors are logged and not raised, so the caller cannot tell whether the save
            ' happened.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SaveFolderPermBuiltinReportLevelOptions")
        Finally
            If rs IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            ' The connection is closed with the helper that matches how the back end opened it.
            If cn IsNot Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the options of a report and/or a task; all False when there is no row.
    ''' </summary>
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByRef blnIncludeMembership As Boolean, ByRef blnIncludeSid As Boolean, Optional ByVal strTaskName As String = "")
        ' The outputs are reset first, so every exit leaves them False unless a row is found,
        ' including an empty key, a failed open or an error.
        blnHideIdenticalPermissions = False : blnIncludeMembership = False : blnIncludeSid = False
        ' At least one of report ID or task name is required, so the Where clause built below
        ' always has a criterion.
        If ISEmpty(strReportID) And ISEmpty(strTaskName) Then Exit Sub
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Try
            Dim strTable As String = "[tblFolderPermReportLevelOptions]"
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, strDBFullPath) Then Exit Sub
            Else
                strTable = "[" & strResName & "tblFolderPermReportLevelOptions]"
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, strDBFullPath) Then Exit Sub
            End If
            Dim cmd As Object = CreateObject("ADODB.Command")
            cmd.ActiveConnection = cn
            Dim lstCriteria As New List(Of String)
            ' Criteria and parameters are appended in the same order because ADO binds "?"
            ' placeholders by position. With both given, the clause is "[ReportID] = ? And
            ' [TaskName] = ?".
            If Not ISEmpty(strReportID) Then
                lstCriteria.Add("[ReportID] = ?")
                cmd.Parameters.Append(cmd.CreateParameter("ReportID", 200, 1, 255, strReportID))
            End If
            If Not ISEmpty(strTaskName) Then
                lstCriteria.Add("[TaskName] = ?")
                cmd.Parameters.Append(cmd.CreateParameter("TaskName", 200, 1, 255, strTaskName))
            End If
            cmd.CommandText = "Select * from " & strTable & " Where " & String.Join(" And ", lstCriteria)
            rs = cmd.Execute()
            ' Only the first matching row is read. Appending "" turns a Null field into an empty
            ' string, which is not "Y", so a Null flag reads as False.
            If rs IsNot Nothing AndAlso Not rs.EOF Then
                blnHideIdenticalPermissions = (CStr(rs("Hide Identical Permissions").Value & "") = "Y")
                blnIncludeMembership = (CStr(rs("Include Membership").Value & "") = "Y")
                blnIncludeSid = (CStr(rs("Include SID").Value & "") = "Y")
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Finally
            ' As in the save, a connection that was never created is skipped, and an open one is
            ' closed by the helper for its back end.
            If cn IsNot Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
                End If
            End If
        End Try
    End Sub
End Module
End Namespace
