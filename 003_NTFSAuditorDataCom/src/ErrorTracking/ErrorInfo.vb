' Errors met while a report is collected: one row in tblError (Src, ReportName, ErrorNumber,
' ErrorItemName, ErrorMessage) of the report store, which the report windows list under the report.
Namespace ErrorTracking

    Public Class ErrorInfo

        ''' <summary>
        ''' Writes one error row, opening and closing its own connection on each call; any failure
        ''' is logged under the caller's strModule and strProcedure and is not rethrown.
        ''' </summary>
        Public Shared Sub SetErrorInfo(ByVal strDatabase As String, ByVal strSrc As String, ByVal strReportName As String, ByVal strItemName As String, _
                                       ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModule As String, ByVal strProcedure As String)
            Dim objConnection As Object = Nothing
            Dim blnIsMDB As Boolean = (ADConnectionManager.BackEndDatabase = modGlobal.DatabaseType.MDB)
            Try
                If String.IsNullOrEmpty(strDatabase) Then
                    ' With no database given, the default follows the backend. A gstrAppPath of
                    ' C:\App gains a backslash before the file name, while C:\App\ is used as it
                    ' is.
                    strDatabase = IIf(blnIsMDB, modGlobal.gstrAppPath & IIf(Right$(modGlobal.gstrAppPath, 1) <> "\", "\", "") & modGlobal.DB_NAME_BUILTIN_REPORTS, "NTFSSecurityAuditor-" & My.Computer.Name)
                End If
                If blnIsMDB Then
                    If Not mGlob.OpenConnection(objConnection, strDatabase) Then Exit Sub
                ElseIf Not mGlob.OpenDBConnectionEx(objConnection, strDatabase) Then
                    Exit Sub
                End If
                ' ExecuteCommand binds values by position, so their order must match the column
                ' list, with lngErrorNumber before strItemName.
                modReportStatus.ExecuteCommand(objConnection, "Insert into [tblError] (Src, ReportName, ErrorNumber, ErrorItemName, ErrorMessage) values (?, ?, ?, ?, ?)", _
                                               strSrc, strReportName, lngErrorNumber, strItemName, strErrorMessage)
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, strModule, strProcedure)
            Finally
                ' Finally also runs after a failed open returns early, and blnIsMDB makes the
                ' close call match the open call.
                If blnIsMDB Then
                    mGlob.CloseConnection(objConnection)
                Else
                    mGlob.CloseDBConnectionEx(objConnection)
                End If
            End Try
        End Sub

    End Class

End Namespace
