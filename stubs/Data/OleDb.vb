' Stand-in (not the real thing): System.Data.OleDb with the Jet 4.0 provider, which Mono does not
' have (its OleDb throws). A Module at the global level, so that both `OleDbConnection` (in files
' that import System.Data.OleDb) and `OleDb.OleDbConnection` bind here, to one type. Jet databases
' are the SQLite files of the ADODB stand-in; the Jet text driver (Extended Properties='text;...',
' Data Source = a folder) loads the CSV files a query names into an in-memory SQLite database.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO
Imports Mono.Data.Sqlite

Public Module OleDb

    Public Class OleDbConnection
        Implements IDisposable
        Public Property ConnectionString As String = ""
        Friend Db As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Db Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open()
            If Db IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim parts As Dictionary(Of String, String) = JetSql.ParseConnectionString(ConnectionString)
            Dim provider As String = ""
            Dim source As String = ""
            parts.TryGetValue("Provider", provider)
            parts.TryGetValue("Data Source", source)
            If Not provider.StartsWith("Microsoft.Jet.OLEDB", StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("The '" & provider & "' provider is not registered on the local machine.")
            End If
            Dim props As String = ""
            If parts.TryGetValue("Extended Properties", props) AndAlso props.StartsWith("text", StringComparison.OrdinalIgnoreCase) Then
                Folder = JetSql.LocalPath(source)
                If Not Directory.Exists(Folder) Then Throw New InvalidOperationException("'" & source & "' is not a valid path.")
                Db = New SqliteConnection("Data Source=:memory:")
                Db.Open()
            Else
                Db = JetSql.OpenFile(source)
            End If
        End Sub

        ' The folder of a text-driver connection; Nothing for a database file.
        Friend Folder As String

        Public Sub Close()
            If Db IsNot Nothing Then Db.Close()
            Db = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>The query as SQLite runs it; for the text driver, each CSV file it names in
        ''' brackets is first loaded as a table of that name.</summary>
        Friend Function Prepare(ByVal sql As String) As String
            If Folder IsNot Nothing Then
                For Each m As Match In Regex.Matches(sql, "\[([^\]]+)\]")
                    Dim file As String = JetSql.LocalPath(Path.Combine(Folder, m.Groups(1).Value))
                    If System.IO.File.Exists(file) Then LoadText(file, m.Groups(1).Value)
                Next
            End If
            Return JetSql.Translate(sql)
        End Function

        ' The first line names the columns (HDR=Yes), an unnamed one F1, F2 ... by position; an
        ' empty cell reads as Null, as with Jet.
        Private Sub LoadText(ByVal file As String, ByVal table As String)
            Using parser As New TextFieldParser(file)
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                Dim header() As String = If(parser.EndOfData, New String() {}, parser.ReadFields())
                Dim cols As New List(Of String)
                For i As Integer = 0 To header.Length - 1
                    cols.Add("[" & If(header(i).Trim().Length = 0, "F" & (i + 1), header(i).Trim()) & "] TEXT")
                Next
                JetSql.ExecuteNonQuery(Db, "DROP TABLE IF EXISTS [" & table & "]")
                JetSql.ExecuteNonQuery(Db, "CREATE TABLE [" & table & "] (" & String.Join(", ", cols) & ")")
                Dim marks As String = String.Join(", ", header.Select(Function(h) "?"))
                Using tx As SqliteTransaction = Db.BeginTransaction()
                    While Not parser.EndOfData
                        Dim cells() As String = parser.ReadFields()
                        Dim values As New List(Of Object)
                        For i As Integer = 0 To header.Length - 1
                            values.Add(If(i < cells.Length AndAlso cells(i).Length > 0, CObj(cells(i)), DBNull.Value))
                        Next
                        JetSql.ExecuteNonQuery(Db, "INSERT INTO [" & table & "] VALUES (" & marks & ")", values)
                    End While
                    tx.Commit()
                End Using
            End Using
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable
        Private ReadOnly _sql As String
        Private ReadOnly _cn As OleDbConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            _sql = selectCommandText
            _cn = selectConnection
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            Me.New(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub

        ''' <summary>The select statement's parameters, bound to its ? markers by position.</summary>
        Public ReadOnly Property SelectCommand As New OleDbCommand()

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return Fill(dataSet, "Table")
        End Function

        ''' <summary>Fills (or adds) the named table; a closed connection is opened for the fill
        ''' and closed again, as DataAdapter does.</summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Run(Function(a) a.Fill(dataSet, srcTable))
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return Run(Function(a) a.Fill(dataTable))
        End Function

        Private Function Run(ByVal fill As Func(Of SqliteDataAdapter, Integer)) As Integer
            Dim opened As Boolean = _cn.State = ConnectionState.Closed
            If opened Then _cn.Open()
            Try
                Using cmd As New SqliteCommand(_cn.Prepare(_sql), _cn.Db)
                    For Each value As Object In SelectCommand.Parameters.Values
                        cmd.Parameters.Add(New SqliteParameter() With {.Value = If(value, DBNull.Value)})
                    Next
                    Using a As New SqliteDataAdapter(cmd)
                        Return fill(a)
                    End Using
                End Using
            Catch ex As SqliteException
                Throw New InvalidOperationException(JetSql.JetError(ex).Message, ex)
            Finally
                If opened Then _cn.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>A data adapter's select command: only its parameters are used.</summary>
    Public Class OleDbCommand
        Implements IDisposable
        Public ReadOnly Property Parameters As New OleDbParameterCollection()

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        ''' <summary>Jet binds by position: the name is not used.</summary>
        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As Object
            Values.Add(value)
            Return value
        End Function
    End Class

End Module
