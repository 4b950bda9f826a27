Imports NTFSAuditorCommon

''' <summary>
''' The error list that DatabaseHelpers.GetReportStatus and GetReportStatusWithTableName show
''' after a collection: every row of the error table of mstr_DbName. On the local files that
''' table is tblError; on SQL Server it is mstr_ErrorTableName.
''' </summary>
Public Class ErrorReportForm

    ''' <summary>
    ''' Used as the Jet file path on the local back end, and passed to OpenDBConnectionEx otherwise,
    ''' so it must be set before the form loads.
    ''' </summary>
    Public mstr_DbName As String
    Public mstr_ErrorTableName As String

    Private Sub ErrorReportForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim intField As Integer
        Dim arrValues() As Object
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                objRecordset = CreateObject("ADODB.Recordset")
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mstr_DbName)
                ' A forward-only, read-only cursor is enough because each row is read once, in
                ' order.
                objRecordset.Open("Select * from tblError order by Src", objConnection, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
            Else
                If Not OpenDBConnectionEx(objConnection, mstr_DbName) Then Exit Sub
                ' Doubling closing brackets keeps the name one bracketed identifier, so "a]b"
                ' becomes [a]]b]. If either open fails the sub exits, and Finally still closes
                ' whatever was opened.
                If Not OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & Replace(mstr_ErrorTableName, "]", "]]") & "] order by Src") Then Exit Sub
            End If
            For intField = 0 To objRecordset.Fields.Count - 1
                ' Grid columns take the field names, so the grid's shape follows whatever columns
                ' the table has.
                dgErrors.Columns.Add(objRecordset.Fields(intField).Name, objRecordset.Fields(intField).Name)
            Next
            While Not objRecordset.EOF
                ReDim arrValues(objRecordset.Fields.Count - 1)
                For intField = 0 To objRecordset.Fields.Count - 1
                    ' Convert.ToString turns a database Null into an empty string.
                    arrValues(intField) = Convert.ToString(objRecordset.Fields(intField).Value)
                Next
                dgErrors.Rows.Add(arrValues)
                objRecordset.MoveNext()
            End While
            dgErrors.AutoResizeColumns()
        Catch ex As Exception
            ' Errors are only logged, and rows already added stay in the grid.
            WriteToLog(Err.Number, ex.Message, "ErrorReportForm", "ErrorReportForm_Load")
        Finally
            ' A nonzero State means the object is open, so only open objects are closed.
            If objRecordset IsNot Nothing AndAlso objRecordset.State Then objRecordset.Close()
            If objConnection IsNot Nothing AndAlso objConnection.State Then objConnection.Close()
        End Try
    End Sub
End Class
