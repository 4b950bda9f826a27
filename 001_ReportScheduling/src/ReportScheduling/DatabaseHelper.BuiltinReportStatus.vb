Namespace ReportScheduling
''' <summary>
''' Status rows and shared-folder options of the built-in and search permission reports
''' (tblStatus, tblSharedFoldersList, tblFolderPermReportLevelOptions), read from the report
''' database of either back end (SQL Server tables carry the data handler's table prefix).
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>
    ''' Runs a parameterised query on a report database of the active back end and hands its
    ''' recordset to read; False when the store cannot be opened or the query or the read fails
    ''' (logged under procedureName).
    ''' </summary>
    Private Function QueryReportDb(ByVal strDB As String, ByVal strSQL As String, ByVal values() As String, ByVal procedureName As String, ByVal read As Action(Of Object)) As Boolean
        Dim cn As Object = Nothing
        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, strDB) Then Return False
            Else
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, strDB) Then Return False
            End If
            Dim cmd As Object = CreateObject("ADODB.Command")
            cmd.ActiveConnection = cn
            cmd.CommandText = strSQL
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.Append(cmd.CreateParameter("p" & i, 200, 1, 4000, values(i)))
            Next
            read(cmd.Execute())
            Return True
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", procedureName)
            Return False
        Finally
            If cn IsNot Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' First row of a parameterised query on a report database: the named fields' values
    ''' (DBNull as Nothing), or Nothing when there is no row or the store cannot be read.
    ''' </summary>
    Private Function ReadReportRow(ByVal strDB As String, ByVal strSQL As String, ByVal fields() As String, ByVal ParamArray values() As String) As Object()
        Dim result() As Object = Nothing
        Dim read As Boolean = QueryReportDb(strDB, strSQL, values, "ReadReportRow",
            Sub(rs As Object)
                If rs Is Nothing OrElse rs.EOF Then Return
                Dim row(fields.Length - 1) As Object
                For i As Integer = 0 To fields.Length - 1
                    Dim v As Object = rs(fields(i)).Value
                    row(i) = If(IsDBNull(v), Nothing, v)
                Next
                result = row
            End Sub)
        Return If(read, result, Nothing)
    End Function

    ''' <summary>Table name as the back end stores it: bare on Access, prefixed on SQL Server.</summary>
    Private Function ReportTable(ByVal strTable As String, ByVal strPrefix As String) As String
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then Return "[" & strTable & "]"
        Return "[" & strPrefix & strTable & "]"
    End Function

    ''' <summary>
    ''' Status ("C" = canceled) and date of a permission report's collection: the tblStatus row
    ''' of the report whose [Folder Path] is the folder-and-options key the collector wrote
    ''' ("folder|flag|level|flag"). Both stay empty when there is no row.
    ''' </summary>
    Public Sub GetBuiltinReportStatus(ByVal strFolderKey As String, ByVal strReportID As String, ByVal strReportDBName As String, ByRef strStatus As String, ByVal strTablePrefix As String, Optional ByRef strReportDate As String = "")
        strStatus = String.Empty
        Dim row() As Object = ReadReportRow(strReportDBName, "Select [ReportStatus], [ReportDate] from " & ReportTable("tblStatus", strTablePrefix) & " where [ReportName] = ? and [Folder Path] = ?", New String() {"ReportStatus", "ReportDate"}, strReportID, strFolderKey)
        If row IsNot Nothing Then
            strStatus = CStr(row(0) & "")
            strReportDate = CStr(row(1) & "")
        End If
    End Sub

    ''' <summary>
    ''' Status of the collection that fills the report window with this handle (tblStatus
    ''' [CurrentWindowHandle], Reports database); empty when there is none.
    ''' </summary>
    Public Sub GetBuiltinReportDataCollectionStatus(ByVal strWindowHandle As String, ByRef strStatus As String)
        strStatus = String.Empty
        Dim strDB As String = If(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Reports"), GObj_DataHandler.SingleSQLDbName("Reports"))
        Dim row() As Object = ReadReportRow(strDB, "Select [ReportStatus] from " & ReportTable("tblStatus", GObj_DataHandler.GetTableResName("Reports")) & " where [CurrentWindowHandle] = ?", New String() {"ReportStatus"}, strWindowHandle)
        If row IsNot Nothing Then strStatus = CStr(row(0) & "")
    End Sub

    ''' <summary>
    ''' Options a shared folder was collected with (tblSharedFoldersList of the report, or of the
    ''' search task for a search report): include subfolders and folder level. False and 0 when
    ''' there is no row.
    ''' </summary>
    Public Sub GetFolderOptionsForSharedFolder(ByVal vSharedFolder As Object, ByVal strDBName As String, ByVal strSharedRepID As String, ByRef bIncludeSubFolders As Boolean, ByRef iLevel As Short, ByVal strTablePrefix As String)
        bIncludeSubFolders = False
        iLevel = 0
        Dim strKey As String = If(IsSearchReport, "[TaskName]", "[ReportID]")
        Dim row() As Object = ReadReportRow(strDBName, "SELECT [Include subFolders], [Folder Level] FROM " & ReportTable("tblSharedFoldersList", strTablePrefix) & " WHERE [Folder Path] = ? AND " & strKey & " = ?", New String() {"Include subFolders", "Folder Level"}, CStr(vSharedFolder), strSharedRepID)
        If row IsNot Nothing Then
            If row(0) IsNot Nothing Then bIncludeSubFolders = CBool(row(0))
            If row(1) IsNot Nothing Then iLevel = CShort(row(1))
        End If
    End Sub

    ''' <summary>
    ''' The report-level input of a folder permission report that is part of its status key:
    ''' its hide-identical-permissions option (GetFolderPermBuiltinReportLevelOptions).
    ''' </summary>
    Public Sub GetFolderPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String)
        Dim blnMembership As Boolean, blnSid As Boolean
        GetFolderPermBuiltinReportLevelOptions(strDBFullPath, strReportID, blnHideIdenticalPermissions, strResName, blnMembership, blnSid)
    End Sub
End Module
End Namespace
