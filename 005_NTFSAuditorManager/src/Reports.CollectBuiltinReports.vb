' Clears old collected rows and then gathers built-in report data for a list of servers. When a
' run is forced and the report is not Report114, rows tied to each listed server are deleted from
' every table in Tables and from the status table. The delete goes through the Access helpers or
' the SQL Server helpers, depending on the configured back end. Report16 and Report17 then go to
' RunReport with a date-time reference string. Every other report is passed to Collect, but only
' for servers that have no status row for that exact report ID.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports App.SystemReport

Partial Public Class Reports
	
	''' <summary>
	''' Because of On Error Resume Next, a failing delete, query or collect call is skipped silently
	''' and execution continues with the next statement, so the caller is never told that a step
	''' failed.
	''' </summary>
	Public Sub CollectBuiltinReports(ByVal strReportID As String, ByRef WndHandle As Integer, ByVal ABForced As Boolean, Optional ByRef varDomains As Object = Nothing, Optional ByRef varDomainsUserName As Object = Nothing, Optional ByRef VarDomainPassword As Object = Nothing, Optional ByRef varServers As Object = Nothing, Optional ByRef varServerUserName As Object = Nothing, Optional ByRef VarServerPassword As Object = Nothing)
		On Error Resume Next
		Dim ServerIdx As Short
		Dim Result As String
		Dim DomainServerCount As Short
		Dim TableIdx As Short
        Dim OnlyOneServer As Short

        Dim varProcessingDomainsName() As Object = Nothing

        Dim varProcessingServers() As Object = Nothing
        Dim varProcessingServersUserName() As Object = Nothing
        Dim varProcessingServersPassword() As Object = Nothing


        Dim aServerName As String

		' Setting the column count to zero before any data is gathered leaves no columns from a
		' previously shown report.
		_dataHandler.GGrid.ColumnCount = 0

		DomainServerCount = 0
        OnlyOneServer = False

		'************************************************************
		'** Delete all records that correspond to a server to
		'** analyse
		'************************************************************
        If strReportID = "Report114" Then
        Else
            If ABForced Then
                'Security providers
                '0: ADO
                '1: ADO.net
                Select Case NTFSAuditorCommon.ADConnectionManager.BackEndDatabase
                    Case NTFSAuditorCommon.mGlob.DatabaseOption.MDB
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            For ServerIdx = 0 To UBound(varServers)
                                If Trim(varServers(ServerIdx)) <> "" Then
                                    For TableIdx = 0 To UBound(Tables)
                                        aServerName = String.Empty
                                        aServerName = varServers(ServerIdx)
                                        ' An entry of \\FS01 loses its leading double backslash
                                        ' here and the Replace below removes any other backslash,
                                        ' so the filter matches ServerName FS01; an entry such as
                                        ' FS01\data would become FS01data.
                                        If aServerName.StartsWith("\\") Then
                                            aServerName = aServerName.Replace("\\", "").Trim
                                        End If
                                        ' Requiring DomainName to be a single space limits the
                                        ' delete to server rows rather than domain rows;
                                        ' BuildReportIdFilter appends the report-specific
                                        ' condition.
                                        Result = "DomainName = ' ' And ServerName = " & DatabaseHelpers.Quotes(Replace(aServerName, "\", "")) & BuildReportIdFilter(strReportID)
                                        DatabaseHelpers.Zap(Tables(TableIdx), _dataHandler.DbName("."), Result)
                                        ' Status rows are matched on the raw entry with its
                                        ' backslashes kept, and the Like pattern removes rows for
                                        ' any report name starting with the ID, so Report1 also
                                        ' clears Report10 rows; this same delete is repeated on
                                        ' every table iteration.
                                        DatabaseHelpers.Zap("tblStatus", _dataHandler.DbName("."), "Src=" & DatabaseHelpers.Quotes(varServers(ServerIdx)) & " And ReportName Like " & DatabaseHelpers.Quotes(strReportID & "%"))
                                    Next
                                End If
                            Next
                        End If

                    Case NTFSAuditorCommon.mGlob.DatabaseOption.SQL
                        If Not IsNothing(varServers) And IsArray(varServers) Then
                            For ServerIdx = 0 To UBound(varServers)
                                If Trim(varServers(ServerIdx)) <> "" Then
                                    For TableIdx = 0 To UBound(Tables)
                                        aServerName = String.Empty
                                        aServerName = varServers(ServerIdx)
                                        If aServerName.StartsWith("\\") Then
                                            aServerName = aServerName.Replace("\\", "").Trim
                                        End If
                                        Result = "DomainName = ' ' And ServerName = " & DatabaseHelpers.Quotes(Replace(aServerName, "\", "")) & BuildReportIdFilter(strReportID)
                                        ' The target database name is built from the local machine
                                        ' name, so each computer works against its own
                                        ' NTFSSecurityAuditor- database.
                                        DatabaseHelpers.ZapSQLTable(Tables(TableIdx), String.Concat("NTFSSecurityAuditor-", My.Computer.Name), Result)
                                        DatabaseHelpers.ZapSQLTable("[BRtblStatus]", String.Concat("NTFSSecurityAuditor-", My.Computer.Name), "Src=" & DatabaseHelpers.Quotes(varServers(ServerIdx)) & " And ReportName Like " & DatabaseHelpers.Quotes(strReportID & "%"))
                                    Next
                                End If
                            Next
                        Else
                            ' Only on the SQL back end, and only when no server array was passed,
                            ' are the domain share collections removed instead.
                            If Not IsNothing(varDomains) And IsArray(varDomains) Then
                                DeleteDomainShareCollection(varDomains, strReportID)
                            End If
                        End If
                End Select
            End If
        End If

        If (strReportID = "Report16") Or (strReportID = "Report17") Then
            Dim UserNameReference As String = String.Empty
            ' The reference is today's date, formatted with a leading space, followed by the
            ' current time of day.
            UserNameReference = Support.Format(Today, " dd mmm yyyy", FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & " " & TimeOfDay

            RunReport(strReportID, WndHandle, UserNameReference, varDomains, varServers, varDomainsUserName, VarDomainPassword, varServerUserName, VarServerPassword)
        Else
            If Not IsNothing(varServers) And IsArray(varServers) Then
                For ServerIdx = 0 To UBound(varServers)
                    If Trim(varServers(ServerIdx)) <> "" Then
                        ' A server is skipped when tblStatus already has a row with exactly this
                        ' report ID for it; after a forced MDB run those rows were deleted above,
                        ' so every listed server qualifies again.
                        If Not DatabaseHelpers.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseHelpers.Quotes(varServers(ServerIdx)) & "And ReportName=" & DatabaseHelpers.Quotes(strReportID), _dataHandler.DbName(".")) Then
                            DomainServerCount = DomainServerCount + 1
                            ' The new upper bound equals the count, so with two qualifying servers
                            ' the array spans indexes 0 to 2 and its last slot stays unset.
                            ReDim Preserve varProcessingServers(DomainServerCount)
                            varProcessingServers(DomainServerCount - 1) = varServers(ServerIdx)
                        End If
                    End If
                Next
            End If

            If DomainServerCount > 0 Then
                ' The rows of a forced run were deleted above; Collect runs the report's own collector.
                Collect(strReportID, WndHandle, False, Nothing, varProcessingServers)
            End If

            ' The working arrays are released once Collect has returned.
            varProcessingServers = Nothing
            varProcessingServersUserName = Nothing
            varProcessingServersPassword = Nothing
        End If

	End Sub
End Class
