' Sends the current recordset row's report name to a late-bound collector, picking which of
' domains, servers and optionValue to pass from the domain count, the server count and hasOption.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form

	Private Sub CollectReport(ByRef collector As Object, ByRef hasOption As Boolean, ByRef domains As Object, ByRef servers As Object, Optional ByRef optionValue As Object = Nothing)
		' Both lists are sent only when both counts are positive; if neither count is positive,
		' Collect is never called.
		If _serverCount > 0 And _domainCount > 0 Then
			If Not hasOption Then
				collector.Collect(_dbRecordset("Report Name").value, 0, False, domains, servers)
			Else
				collector.Collect(_dbRecordset("Report Name").value, 0, False, domains, servers, optionValue)
			End If
		ElseIf _domainCount > 0 Then
			If Not hasOption Then
				collector.Collect(_dbRecordset("Report Name").value, 0, False, domains)
			Else
				' The empty argument slot keeps optionValue in sixth position, so servers is omitted
				' rather than passed.
				collector.Collect(_dbRecordset("Report Name").value, 0, False, domains, , optionValue)
			End If
		ElseIf _serverCount > 0 Then
			If Not hasOption Then
				' The empty slot omits domains so that servers stays in fifth position.
				collector.Collect(_dbRecordset("Report Name").value, 0, False, , servers)
			Else
				collector.Collect(_dbRecordset("Report Name").value, 0, False, , servers, optionValue)
			End If
		End If
	End Sub
End Class
