' Stand-in (not the real thing): a SQL Server on this machine, as the program reaches it through
' ADODB ("Provider=sqloledb") and System.Data.SqlClient. There is no server: each database is one
' SQLite file, <name>.db, in the folder that SECURITY_SQLSERVER_FOLDER names (default: SqlServer
' beside Stubs.dll). Windows authentication is accepted; SQL authentication must match a login of
' SECURITY_SQLSERVER_LOGINS ("name=password;name2=password2"). Only the server names of this
' machine (".", "(local)", "localhost", 127.0.0.1, the machine name, with or without \INSTANCE)
' are reached.
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module SqlServer

    Friend ReadOnly Property Folder As String
        Get
            Dim f As String = Environment.GetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER")
            If String.IsNullOrEmpty(f) Then f = Path.Combine(Path.GetDirectoryName(GetType(SqlServer).Assembly.Location), "SqlServer")
            f = JetSql.LocalPath(f)
            Directory.CreateDirectory(f)
            Return f
        End Get
    End Property

    Private ReadOnly SystemDatabases() As String = {"master", "tempdb", "model", "msdb"}

    Private Function DbFile(ByVal name As String) As String
        Return Path.Combine(Folder, name & ".db")
    End Function

    Private Function Exists(ByVal name As String) As Boolean
        Return Array.IndexOf(SystemDatabases, name.ToLowerInvariant()) >= 0 OrElse File.Exists(JetSql.LocalPath(DbFile(name)))
    End Function

    ''' <summary>Logs on as the connection string says and opens its database ("Initial Catalog"):
    ''' the SQLite file, or an empty one in memory for master.</summary>
    Friend Function Connect(ByVal cs As String) As SqliteConnection
        Dim p As Dictionary(Of String, String) = JetSql.ParseConnectionString(cs)
        Dim server As String = Value(p, "Data Source", "Server", "Address")
        Dim host As String = Regex.Replace(server, "[\\,].*$", "").Trim().ToLowerInvariant()
        If Array.IndexOf(New String() {".", "(local)", "localhost", "127.0.0.1", Environment.MachineName.ToLowerInvariant()}, host) < 0 Then
            Throw New SqlClient.SqlException(53, "A network-related or instance-specific error occurred while establishing a connection to SQL Server. The server was not found or was not accessible. (" & server & ")")
        End If
        Dim integrated As String = Value(p, "Integrated Security", "Trusted_Connection").ToLowerInvariant()
        If integrated <> "sspi" AndAlso integrated <> "true" AndAlso integrated <> "yes" Then
            Dim user As String = Value(p, "User ID", "UID", "User")
            Dim password As String = Value(p, "Password", "PWD")
            Dim known As Boolean = False
            For Each login As String In If(Environment.GetEnvironmentVariable("SECURITY_SQLSERVER_LOGINS"), "").Split(";"c)
                Dim pair() As String = login.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso String.Equals(pair(0).Trim(), user, StringComparison.OrdinalIgnoreCase) AndAlso pair(1) = password Then known = True
            Next
            If Not known Then Throw New SqlClient.SqlException(18456, "Login failed for user '" & user & "'.")
        End If
        Dim db As String = Value(p, "Initial Catalog", "Database")
        Dim cn As SqliteConnection
        If db.Length = 0 OrElse Array.IndexOf(SystemDatabases, db.ToLowerInvariant()) >= 0 Then
            cn = New SqliteConnection("Data Source=:memory:")
        ElseIf Exists(db) Then
            cn = New SqliteConnection("Data Source=" & JetSql.LocalPath(DbFile(db)) & ";Version=3;Default Timeout=30")
        Else
            Throw New SqlClient.SqlException(4060, "Cannot open database """ & db & """ requested by the login. The login failed.")
        End If
        cn.Open()
        Return cn
    End Function

    Private Function Value(ByVal p As Dictionary(Of String, String), ByVal ParamArray keys() As String) As String
        For Each k As String In keys
            If p.ContainsKey(k) Then Return p(k).Trim()
        Next
        Return ""
    End Function

    Private ReadOnly ServerStatement As New Regex("^\s*(use\s+master\s+)?(create|drop|alter)\s+database\s+\[((?:[^\]]|\]\])+)\]", RegexOptions.IgnoreCase)
    Private ReadOnly ThreePart As New Regex("\[((?:[^\]]|\]\])+)\]\s*\.\s*dbo\s*\.\s*", RegexOptions.IgnoreCase)

    ''' <summary>SQL Server's own statements and names on SQLite: CREATE/DROP/ALTER DATABASE act on
    ''' the files (Nothing is returned: nothing is left to run), [db].dbo.[t] reads the attached
    ''' file of db, dbo. goes, sys.objects and sys.databases are looked up.</summary>
    Friend Function Prepare(ByVal cn As SqliteConnection, ByVal sql As String) As String
        Dim m As Match = ServerStatement.Match(sql)
        If m.Success Then
            Dim name As String = m.Groups(3).Value.Replace("]]", "]")
            Select Case m.Groups(2).Value.ToLowerInvariant()
                Case "create"
                    If Exists(name) Then Throw New SqlClient.SqlException(1801, "Database '" & name & "' already exists. Choose a different database name.")
                    Using db As New SqliteConnection("Data Source=" & DbFile(name))
                        db.Open()
                        Using cmd As SqliteCommand = db.CreateCommand()
                            cmd.CommandText = "PRAGMA user_version = 1"
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                Case "drop"
                    If Not Exists(name) Then Throw New SqlClient.SqlException(3701, "Cannot drop the database '" & name & "', because it does not exist or you do not have permission.")
                    File.Delete(JetSql.LocalPath(DbFile(name)))
                Case Else
                    If Not Exists(name) Then Throw New SqlClient.SqlException(5011, "User does not have permission to alter database '" & name & "', the database does not exist, or the database is not in a state that allows access checks.")
            End Select
            Return Nothing
        End If
        sql = Regex.Replace(sql, "^\s*use\s+master\s+", "", RegexOptions.IgnoreCase)
        sql = ThreePart.Replace(sql, Function(t As Match) Attach(cn, t.Groups(1).Value.Replace("]]", "]")))
        sql = Regex.Replace(sql, "(\[dbo\]|\bdbo)\s*\.\s*", "", RegexOptions.IgnoreCase)
        ' SQL Server drops the trailing spaces of a name in brackets ([DomainName ] is DomainName).
        sql = Regex.Replace(sql, "\[((?:[^\]]|\]\])*?)\s+\]", "[$1]")
        If Regex.IsMatch(sql, "\bsys\s*\.\s*objects\b", RegexOptions.IgnoreCase) Then
            Run(cn, "CREATE TEMP VIEW IF NOT EXISTS sys_objects AS SELECT name, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'IT' END AS type FROM main.sqlite_master WHERE name NOT LIKE 'sqlite%'")
            sql = Regex.Replace(sql, "\bsys\s*\.\s*objects\b", "temp.sys_objects", RegexOptions.IgnoreCase)
        End If
        If Regex.IsMatch(sql, "\bsys\s*\.\s*databases\b", RegexOptions.IgnoreCase) Then
            Run(cn, "CREATE TEMP TABLE IF NOT EXISTS sys_databases (name TEXT COLLATE NOCASE, database_id INTEGER)")
            Run(cn, "DELETE FROM temp.sys_databases")
            Dim names As New List(Of String)(SystemDatabases)
            For Each f As String In Directory.GetFiles(Folder, "*.db")
                names.Add(Path.GetFileNameWithoutExtension(f))
            Next
            For k As Integer = 0 To names.Count - 1
                Run(cn, "INSERT INTO temp.sys_databases VALUES (?, ?)", names(k), k + 1)
            Next
            sql = Regex.Replace(sql, "\bsys\s*\.\s*databases\b", "temp.sys_databases", RegexOptions.IgnoreCase)
        End If
        Return sql
    End Function

    ' The schema name that reads database db: main when it is the connection's own file.
    Private Function Attach(ByVal cn As SqliteConnection, ByVal db As String) As String
        If String.Equals(Path.GetFileNameWithoutExtension(cn.DataSource), db, StringComparison.OrdinalIgnoreCase) Then Return ""
        Dim known As Boolean = False
        Using cmd As SqliteCommand = cn.CreateCommand()
            cmd.CommandText = "PRAGMA database_list"
            Using r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    If String.Equals(r.GetString(1), db, StringComparison.OrdinalIgnoreCase) Then known = True
                End While
            End Using
        End Using
        If Not known Then
            If Not Exists(db) Then Throw New SqlClient.SqlException(4060, "Cannot open database """ & db & """ requested by the login. The login failed.")
            Run(cn, "ATTACH DATABASE ? AS [" & db & "]", JetSql.LocalPath(DbFile(db)))
        End If
        Return "[" & db & "]."
    End Function

    Private Sub Run(ByVal cn As SqliteConnection, ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd As SqliteCommand = cn.CreateCommand()
            cmd.CommandText = sql
            JetSql.AddParameters(cmd, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module

''' <summary>System.Data.SqlClient's classes that the program uses, at the global level so that
''' `SqlConnection` and `SqlClient.SqlConnection` bind here (as OleDb does).</summary>
Public Module SqlClient

    Public Class SqlException
        Inherits DbException
        Public ReadOnly Property Number As Integer

        Friend Sub New(ByVal number As Integer, ByVal message As String)
            MyBase.New(message, -2146232060)
            Me.Number = number
        End Sub
    End Class

    Public Class SqlConnection
        Implements IDisposable
        ''' <summary>
        ''' The string is only kept here and is parsed when Open calls SqlServer.Connect. SqlClient
        ''' checks the keywords as soon as the property is set and throws on one it does not know.
        ''' </summary>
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
            If Db IsNot Nothing Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Db = SqlServer.Connect(ConnectionString)
        End Sub

        Public Sub Close()
            If Db IsNot Nothing Then Db.Close()
            Db = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class SqlCommand
        Implements IDisposable
        Public Property CommandText As String
        Public Property Connection As SqlConnection
        Public ReadOnly Property Parameters As New SqlParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, Optional ByVal connection As SqlConnection = Nothing)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ' The SQLite command for this one, with its @parameters.
        Friend Function Build() As SqliteCommand
            ' ExecuteNonQuery and ExecuteScalar also give this message that names ExecuteReader,
            ' where SqlClient names the method that was called.
            If Connection Is Nothing OrElse Connection.Db Is Nothing Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")
            Dim text As String
            Try
                text = JetSql.Prepare(Connection.Db, CommandText, True)
            Catch ex As SqliteException
                Throw Failure(ex)
            End Try
            Dim cmd As SqliteCommand = Connection.Db.CreateCommand()
            cmd.CommandText = If(text, "SELECT 0 WHERE 0")
            For Each p As KeyValuePair(Of String, Object) In Parameters.Items
                ' A parameter whose value is Nothing is sent as DBNull here, while SqlClient
                ' treats a Nothing value as a parameter that was not supplied.
                cmd.Parameters.Add(New SqliteParameter(p.Key, If(p.Value, DBNull.Value)))
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Try
                Using cmd As SqliteCommand = Build()
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                Throw Failure(ex)
            End Try
        End Function

        Public Function ExecuteScalar() As Object
            Try
                Using cmd As SqliteCommand = Build()
                    Return cmd.ExecuteScalar()
                End Using
            Catch ex As SqliteException
                Throw Failure(ex)
            End Try
        End Function

        Public Function ExecuteReader() As SqlDataReader
            Try
                Dim dt As New DataTable()
                Using cmd As SqliteCommand = Build(), a As New SqliteDataAdapter(cmd)
                    a.Fill(dt)
                End Using
                Return New SqlDataReader(dt)
            Catch ex As SqliteException
                Throw Failure(ex)
            End Try
        End Function

        ''' <summary>Each statement has finished when its Execute returns: nothing is left to cancel.</summary>
        Public Sub Cancel()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>SQL Server's error for a failed statement (208 missing table, 207 missing column).</summary>
    Friend Function Failure(ByVal ex As SqliteException) As SqlException
        Dim msg As String = Regex.Replace(ex.Message, "^SQLite error\s*", "")
        Dim m As Match = Regex.Match(msg, "no such table: (.*)")
        If m.Success Then Return New SqlException(208, "Invalid object name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "no such column: (.*)")
        If m.Success Then Return New SqlException(207, "Invalid column name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "table (.*) already exists")
        If m.Success Then Return New SqlException(2714, "There is already an object named '" & m.Groups(1).Value.Trim("["c, "]"c) & "' in the database.")
        ' Every SQLite error other than the three above gets number 102. In SQL Server that number
        ' is the syntax error, so here Number does not tell a lock, a constraint or a type error
        ' apart.
        Return New SqlException(102, msg)
    End Function

    Public Class SqlParameterCollection
        Friend ReadOnly Items As New List(Of KeyValuePair(Of String, Object))

        ''' <summary>
        ''' Gives back the value itself rather than the SqlParameter that SqlClient's AddWithValue
        ''' returns, so callers cannot set a type, size or direction on the result.
        ''' </summary>
        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As Object
            Items.Add(New KeyValuePair(Of String, Object)(parameterName, value))
            Return value
        End Function
    End Class

    ''' <summary>The rows of a query, read when it runs.</summary>
    Public Class SqlDataReader
        Implements IDisposable
        Private ReadOnly _table As DataTable
        Private _pos As Integer = -1

        Friend Sub New(ByVal table As DataTable)
            _table = table
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return _table.Rows.Count > 0
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return _table.Columns.Count
            End Get
        End Property

        Public Function Read() As Boolean
            _pos += 1
            Return _pos < _table.Rows.Count
        End Function

        Default Public ReadOnly Property Item(ByVal i As Object) As Object
            Get
                If TypeOf i Is String Then Return _table.Rows(_pos)(CStr(i))
                Return _table.Rows(_pos)(CInt(i))
            End Get
        End Property

        ''' <summary>
        ''' Close does nothing, so Read and Item still work on the rows afterwards. SqlClient's
        ''' reader throws InvalidOperationException when it is used after Close.
        ''' </summary>
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlDataAdapter
        Implements IDisposable
        Public Property SelectCommand As SqlCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As SqlConnection)
            SelectCommand = New SqlCommand(selectCommandText, selectConnection)
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            Me.New(selectCommandText, New SqlConnection(selectConnectionString))
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return Fill(dataSet, "Table")
        End Function

        ''' <summary>Fills (or adds) the named table; a closed connection is opened for the fill and
        ''' closed again, as DataAdapter does.</summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Run(Function(a) a.Fill(dataSet, srcTable))
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return Run(Function(a) a.Fill(dataTable))
        End Function

        Private Function Run(ByVal fill As Func(Of SqliteDataAdapter, Integer)) As Integer
            Dim cn As SqlConnection = SelectCommand.Connection
            Dim opened As Boolean = cn.State = ConnectionState.Closed
            If opened Then cn.Open()
            Try
                Using cmd As SqliteCommand = SelectCommand.Build(), a As New SqliteDataAdapter(cmd)
                    Return fill(a)
                End Using
            Catch ex As SqliteException
                Throw Failure(ex)
            Finally
                If opened Then cn.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Module
