' Row writer for the network collectors: a local store (IsMDB) is the SQLite file the
' caller names, written through Mono.Data.Sqlite; on SQL Server the caller hands an open ADODB
' recordset (rsSQLConnct, rsStatus, ...) and the rows go through AddNew / Fields / Update.
Imports System.IO
Imports Mono.Data.Sqlite

Friend Class NetworkStore
    Implements IDisposable

    Private _cn As SqliteConnection
    Private ReadOnly _columns As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Resolves a store path as the ADO stand-in does: backslashes, case-insensitive names.</summary>
    Friend Shared Function ResolvePath(ByVal dbFile As String) As String
        Dim p As String = dbFile.Replace("\"c, "/"c)
        If File.Exists(p) Then Return p
        Dim dir As String = Path.GetDirectoryName(p)
        If dir <> "" AndAlso Not Directory.Exists(dir) Then dir = ResolvePath(dir)
        Dim name As String = Path.GetFileName(p)
        If Directory.Exists(dir) Then
            For Each f As String In Directory.GetFileSystemEntries(dir)
                If String.Equals(Path.GetFileName(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
        End If
        Return Path.Combine(dir, name)
    End Function

    Public Sub New(ByVal dbFile As String)
        _cn = New SqliteConnection("Data Source=" & ResolvePath(dbFile) & ";Version=3;Default Timeout=30")
        _cn.Open()
    End Sub

    Private Function ColumnsOf(ByVal table As String) As List(Of String)
        Dim cols As List(Of String) = Nothing
        If _columns.TryGetValue(table, cols) Then Return cols
        cols = New List(Of String)
        Using cmd As New SqliteCommand("PRAGMA table_info([" & table & "])", _cn)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    cols.Add(r.GetString(1))
                End While
            End Using
        End Using
        _columns(table) = cols
        Return cols
    End Function

    ''' <summary>Adds a row: pairs of column name and value. Columns the table lacks are left out; a missing table is made with the given columns.</summary>
    Public Sub Add(ByVal table As String, ByVal ParamArray pairs() As Object)
        table = table.Trim("["c, "]"c)
        Dim cols As List(Of String) = ColumnsOf(table)
        Dim names As New List(Of String), values As New List(Of Object)
        For i As Integer = 0 To pairs.Length - 2 Step 2
            names.Add(CStr(pairs(i))) : values.Add(pairs(i + 1))
        Next
        If cols.Count = 0 Then
            Using cmd As New SqliteCommand("CREATE TABLE [" & table & "] (" & String.Join(", ", names.Select(Function(n) "[" & n & "] TEXT COLLATE NOCASE")) & ")", _cn)
                cmd.ExecuteNonQuery()
            End Using
            _columns.Remove(table)
            cols = ColumnsOf(table)
        End If
        Using cmd As New SqliteCommand(_cn)
            Dim used As New List(Of String)
            For i As Integer = 0 To names.Count - 1
                If cols.Contains(names(i), StringComparer.OrdinalIgnoreCase) Then
                    used.Add("[" & names(i) & "]")
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                End If
            Next
            cmd.CommandText = "INSERT INTO [" & table & "] (" & String.Join(", ", used) & ") VALUES (" & String.Join(", ", cmd.Parameters.Cast(Of SqliteParameter).Select(Function(p) p.ParameterName)) & ")"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs a statement with ? parameters (deletes before a refresh).</summary>
    Public Sub Execute(ByVal sql As String, ByVal ParamArray args() As Object)
        Using cmd As New SqliteCommand(sql, _cn)
            For Each a As Object In args
                cmd.Parameters.Add(New SqliteParameter() With {.Value = a})
            Next
            Try
                cmd.ExecuteNonQuery()
            Catch ex As SqliteException
                ' A table the caller's store does not hold has nothing to clear.
            End Try
        End Using
    End Sub

    ''' <summary>Adds a row to an ADODB recordset the caller opened ("where 1=2") on its SQL table.</summary>
    Public Shared Sub AddToRecordset(ByVal rs As Object, ByVal ParamArray pairs() As Object)
        rs.AddNew()
        For i As Integer = 0 To pairs.Length - 2 Step 2
            Try
                rs.Fields(CStr(pairs(i))).Value = pairs(i + 1)
            Catch ex As Exception
                ' A column the caller's table lacks is left out.
            End Try
        Next
        rs.Update()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _cn IsNot Nothing Then _cn.Close() : _cn.Dispose() : _cn = Nothing
    End Sub
End Class

''' <summary>Where one collector call writes: the store file (IsMDB) or the recordsets the caller handed over, one per table.</summary>
Friend Class RowSink
    Implements IDisposable

    Private ReadOnly _store As NetworkStore
    Private ReadOnly _sets As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal isMdb As Boolean, ByVal dbFile As String)
        If isMdb AndAlso Not String.IsNullOrEmpty(dbFile) Then _store = New NetworkStore(dbFile)
    End Sub

    ''' <summary>On SQL Server, the recordset the caller gave for a table.</summary>
    Public Sub MapRecordset(ByVal table As String, ByVal rs As Object)
        If rs IsNot Nothing Then _sets(table.Trim("["c, "]"c)) = rs
    End Sub

    Public Sub Add(ByVal table As String, ByVal ParamArray pairs() As Object)
        table = table.Trim("["c, "]"c)
        If _store IsNot Nothing Then
            _store.Add(table, pairs)
        ElseIf _sets.ContainsKey(table) Then
            NetworkStore.AddToRecordset(_sets(table), pairs)
        End If
    End Sub

    Public Sub Execute(ByVal sql As String, ByVal ParamArray args() As Object)
        If _store IsNot Nothing Then _store.Execute(sql, args)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _store IsNot Nothing Then _store.Dispose()
    End Sub
End Class
