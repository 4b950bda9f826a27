Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form

	Private Sub CollectReport(ByRef collector As Object, ByRef hasOption As Boolean, ByRef copies As Object, ByRef pages As Object, Optional ByRef optionValue As Object = Nothing)
		' Nothing is collected when neither count is above zero, even when an option value is
		' supplied.
		If _pageCount > 0 And _copyCount > 0 Then
			If Not hasOption Then
				collector.Collect(_dbRecordset("Report Name").value, 0, False, copies, pages)
			Else
				collector.Collect(_dbRecordset("Report Name").value, 0, False, copies, pages, optionValue)
			End If
		ElseIf _copyCount > 0 Then
			If Not hasOption Then
				collector.Collect(_dbRecordset("Report Name").value, 0, False, copies)
			Else
				' The empty argument slot keeps optionValue in sixth position, so pages is omitted
				' rather than passed.
				collector.Collect(_dbRecordset("Report Name").value, 0, False, copies, , optionValue)
			End If
		ElseIf _pageCount > 0 Then
			If Not hasOption Then
				collector.Collect(_dbRecordset("Report Name").value, 0, False, , pages)
			Else
				collector.Collect(_dbRecordset("Report Name").value, 0, False, , pages, optionValue)
			End If
		End If
	End Sub
End Class
