' Collection status of a report: one row in tblStatus per source and report (Src, ReportName,
' ReportStatus "D" collected / "C" cancelled, ReportDate), replaced on every run. The report windows and
' 005's DatabaseHelpers read it to tell a finished collection from a cancelled one.

Friend Module modReportStatus

    ''' <summary>Status of a built-in report run, kept with the report rows in ARKBR.ark (or the SQL database).</summary>
    Public Sub SetReportStatus(ByVal strSrc As String, ByVal strReportName As String, ByVal strFolderPath As String, ByVal strReportDate As String, ByVal strStatus As String)
        Dim strDatabase As String
        If ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB Then
            strDatabase = modGlobal.gstrAppPath & IIf(Right$(modGlobal.gstrAppPath, 1) <> "\", "\", "") & modGlobal.DB_NAME_BUILTIN_REPORTS
        Else
            strDatabase = "NTFSSecurityAuditor-" & My.Computer.Name
        End If
        WriteStatusRow(strSrc, strReportName, strDatabase, strStatus, strReportDate)
    End Sub

    ''' <summary>Status of the user and group enumeration (ADObjectEnumeration) in Enumeration.ark or the SQL database.</summary>
    Public Sub SetReportStatusForEnumeration(ByVal strSrc As String, ByVal strFolderPath As String, ByVal strReportName As String, ByVal strDatabase As String, ByVal strStatus As String)
        WriteStatusRow(strSrc, strReportName, strDatabase, strStatus, Now.ToString("dd MMM, yyyy hh:mm:ss tt"))
    End Sub

    Private Sub WriteStatusRow(ByVal strSrc As String, ByVal strReportName As String, ByVal strDatabase As String, ByVal strStatus As String, ByVal strReportDate As String)
        Dim objConnection As Object = Nothing
        Dim blnIsMDB As Boolean = (ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB)
        Try
            If blnIsMDB Then
                If Not mGlob.OpenConnection(objConnection, strDatabase) Then Exit Sub
            ElseIf Not mGlob.OpenDBConnectionEx(objConnection, strDatabase) Then
                Exit Sub
            End If
            ExecuteCommand(objConnection, "Delete from [tblStatus] where Src = ? and ReportName = ?", strSrc, strReportName)
            ExecuteCommand(objConnection, "Insert into [tblStatus] (Src, ReportName, ReportStatus, ReportDate) values (?, ?, ?, ?)", strSrc, strReportName, strStatus, strReportDate)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "modReportStatus", "SetReportStatus")
        Finally
            If blnIsMDB Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub

    ''' <summary>Runs an action query whose values travel as ADO parameters (adVarWChar, input), in order.</summary>
    Public Sub ExecuteCommand(ByVal objConnection As Object, ByVal strSql As String, ByVal ParamArray values() As Object)
        Dim objCommand As Object = CreateObject("ADODB.Command")
        objCommand.ActiveConnection = objConnection
        objCommand.CommandText = strSql
        For Each value As Object In values
            objCommand.Parameters.Append(objCommand.CreateParameter("", 202, 1, 4000, value))
        Next
        objCommand.Execute()
    End Sub

End Module
