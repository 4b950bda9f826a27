' Stand-in (not the real thing): what the ADODB, ADOX and OleDb stand-ins share to put the local
' Jet stores on SQLite (Mono.Data.Sqlite). A Jet connection string or path opens the SQLite file at
' that path; the Jet SQL is handed on, translated only where SQLite reads it otherwise.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module JetSql

    ' The HRESULTs the Jet provider raises and the callers test: a missing column (parameter
    ' not given), a missing table, and any other failure.
    Friend Const E_PARAMNOTOPTIONAL As Integer = -2147217904
    Friend Const E_NOTABLE As Integer = -2147217865
    Friend Const E_FAIL As Integer = -2147467259

    Friend Function AdoError(ByVal hresult As Integer, ByVal message As String) As Exception
        Return New COMException(message, hresult)
    End Function

    ''' <summary>A SQLite failure as the Jet provider reports it.</summary>
    Friend Function JetError(ByVal ex As Exception) As Exception
        Dim msg As String = Regex.Replace(ex.Message, "^SQLite error\s*", "")
        If msg.Contains("no such column") Then Return AdoError(E_PARAMNOTOPTIONAL, "No value given for one or more required parameters. (" & msg & ")")
        If msg.Contains("no such table") Then Return AdoError(E_NOTABLE, "The Microsoft Jet database engine cannot find the input table or query. (" & msg & ")")
        Return AdoError(E_FAIL, msg)
    End Function

    ''' <summary>Key/value pairs of a connection string; values may be quoted ('text;HDR=Yes').</summary>
    Friend Function ParseConnectionString(ByVal cs As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each m As Match In Regex.Matches(cs, "\s*([^=;]+?)\s*=\s*('[^']*'|""[^""]*""|[^;]*)\s*(;|$)")
            Dim v As String = m.Groups(2).Value.Trim()
            If v.Length >= 2 AndAlso (v(0) = "'"c OrElse v(0) = """"c) Then v = v.Substring(1, v.Length - 2)
            d(m.Groups(1).Value.Trim()) = v
        Next
        Return d
    End Function

    ''' <summary>A Windows path as this machine finds it: '\' becomes '/', and each part of it is
    ''' matched whatever its case (ARKMain.lst / ArkMain.lst).</summary>
    Friend Function LocalPath(ByVal p As String) As String
        If Path.DirectorySeparatorChar = "\"c OrElse String.IsNullOrEmpty(p) Then Return p
        p = p.Replace("\"c, "/"c)
        If File.Exists(p) OrElse Directory.Exists(p) Then Return p
        Dim parts() As String = p.Split("/"c)
        Dim cur As String = If(p.StartsWith("/"), "/", ".")
        For i As Integer = 0 To parts.Length - 1
            If parts(i).Length = 0 Then Continue For
            Dim nextPath As String = Path.Combine(cur, parts(i))
            If Not File.Exists(nextPath) AndAlso Not Directory.Exists(nextPath) AndAlso Directory.Exists(cur) Then
                For Each entry As String In Directory.GetFileSystemEntries(cur)
                    If String.Equals(Path.GetFileName(entry), parts(i), StringComparison.OrdinalIgnoreCase) Then nextPath = entry : Exit For
                Next
            End If
            cur = nextPath
        Next
        If p.StartsWith("/") OrElse cur.StartsWith("./") = False Then Return cur
        Return cur.Substring(2)
    End Function

    ' SQL Server's default collation on the T-SQL path: text compares without regard to case or to
    ' trailing spaces ('' = ' '). Registered here, so each SQLite connection opened after JetSql's first
    ' use has it.
    Friend Const SqlServerCollation As String = "SQL_Latin1_General_CP1_CI_AS"

    <SqliteFunction(Name:=SqlServerCollation, FuncType:=FunctionType.Collation)>
    Friend Class SqlServerText
        Inherits SqliteFunction
        Public Overrides Function Compare(ByVal param1 As String, ByVal param2 As String) As Integer
            Return String.Compare(param1.TrimEnd(" "c), param2.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Sub New()
        SqliteFunction.RegisterFunction(GetType(SqlServerText))
    End Sub

    ''' <summary>Opens the SQLite file that stands for a Jet database (created when missing).</summary>
    Friend Function OpenFile(ByVal dataSource As String) As SqliteConnection
        Dim file As String = LocalPath(dataSource.Trim())
        If file.Length = 0 Then Throw AdoError(E_FAIL, "Could not find file ''.")
        Dim dir As String = Path.GetDirectoryName(Path.GetFullPath(file))
        If Not Directory.Exists(dir) Then Throw AdoError(E_FAIL, "Could not find file '" & dataSource & "'.")
        Dim cn As New SqliteConnection("Data Source=" & file & ";Version=3;Default Timeout=30")
        cn.Open()
        Return cn
    End Function

    ''' <summary>Runs a statement that returns no rows; returns the rows affected. tsql: the
    ''' statement is SQL Server's, not Jet's.</summary>
    Friend Function ExecuteNonQuery(ByVal cn As SqliteConnection, ByVal sql As String, Optional ByVal params As IList(Of Object) = Nothing, Optional ByVal tsql As Boolean = False) As Integer
        Try
            Dim text As String = Prepare(cn, sql, tsql)
            If text Is Nothing Then Return 0
            Using cmd As SqliteCommand = cn.CreateCommand()
                cmd.CommandText = text
                AddParameters(cmd, params)
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As SqliteException
            Throw JetError(ex)
        End Try
    End Function

    ''' <summary>The statement as SQLite runs it; Nothing when it was a server statement that is
    ''' done already (CREATE/DROP/ALTER DATABASE).</summary>
    Friend Function Prepare(ByVal cn As SqliteConnection, ByVal sql As String, ByVal tsql As Boolean) As String
        If tsql Then
            sql = SqlServer.Prepare(cn, sql)
            If sql Is Nothing Then Return Nothing
        End If
        Return Translate(sql, tsql)
    End Function

    Friend Sub AddParameters(ByVal cmd As SqliteCommand, ByVal params As IList(Of Object))
        If params Is Nothing Then Return
        For Each v As Object In params
            If TypeOf v Is SqliteParameter Then cmd.Parameters.Add(v) : Continue For
            cmd.Parameters.Add(New SqliteParameter With {.Value = If(v, DBNull.Value)})
        Next
    End Sub

    ''' <summary>True for a statement that returns rows.</summary>
    Friend Function ReturnsRows(ByVal sql As String) As Boolean
        Return Regex.IsMatch(sql, "^\s*\(*\s*(select|pragma|with)\b", RegexOptions.IgnoreCase)
    End Function

    ' Jet text types, which compare without regard to case (SQL Server's also without trailing spaces);
    ' memo and nvarchar(max) keep a name that still says "text" to SQLite (else '0042' would be stored as 42).
    Private ReadOnly TextType As New Regex("\b(memo|ntext|text|nvarchar|varchar|nchar|char|longtext)\b(\s*\(\s*(\d+|max)\s*\))?", RegexOptions.IgnoreCase)
    Private ReadOnly AlterColumn As New Regex("^\s*alter\s+table\s+(\[[^\]]+\]|\S+)\s+alter\s+column\s+(\[[^\]]+\]|\S+)", RegexOptions.IgnoreCase)

    ''' <summary>Jet SQL as SQLite reads it: '&amp;' joins, "strings", #dates#, lcase/ucase, DELETE * FROM,
    ''' text column types, and ALTER COLUMN (Jet only widens Text there: SQLite text has no width).</summary>
    Friend Function Translate(ByVal sql As String, Optional ByVal tsql As Boolean = False) As String
        Dim m As Match = AlterColumn.Match(sql)
        ' Still fails, as Jet does, when the table or column is missing.
        If m.Success Then Return "SELECT " & m.Groups(2).Value & " FROM " & m.Groups(1).Value & " WHERE 0"
        Dim isDdl As Boolean = Regex.IsMatch(sql, "^\s*(create|alter)\s+table\b", RegexOptions.IgnoreCase)
        Dim sb As New StringBuilder()
        Dim plain As New StringBuilder()
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            If c = "'"c OrElse (c = """"c AndAlso Not tsql) OrElse c = "["c OrElse (c = "#"c AndAlso Not tsql) Then
                Dim before As String = TranslatePlain(plain.ToString(), isDdl, tsql)
                ' SQL Server joins strings with '+': next to a string literal it is a join.
                If tsql AndAlso c = "'"c AndAlso before.TrimEnd().EndsWith("+") Then before = before.TrimEnd().TrimEnd("+"c) & " || "
                sb.Append(before) : plain.Clear()
                Dim close As Char = If(c = "["c, "]"c, c)
                Dim j As Integer = i + 1
                Dim body As New StringBuilder()
                While j < sql.Length
                    If sql(j) = close Then
                        If close <> "]"c AndAlso j + 1 < sql.Length AndAlso sql(j + 1) = close Then
                            body.Append(close) : j += 2 : Continue While
                        End If
                        Exit While
                    End If
                    body.Append(sql(j)) : j += 1
                End While
                Select Case c
                    Case "["c : sb.Append("[").Append(body).Append("]")
                    Case "#"c
                        Dim d As Date
                        If Date.TryParse(body.ToString(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
                            sb.Append("'").Append(d.ToString("yyyy-MM-dd HH:mm:ss")).Append("'")
                        Else
                            sb.Append("#").Append(body).Append("#")
                        End If
                    Case Else : sb.Append("'").Append(body.ToString().Replace("'", "''")).Append("'")
                End Select
                i = j + 1
                If tsql AndAlso c = "'"c Then
                    Dim k As Integer = i
                    While k < sql.Length AndAlso Char.IsWhiteSpace(sql(k))
                        k += 1
                    End While
                    If k < sql.Length AndAlso sql(k) = "+"c Then sb.Append(" || ") : i = k + 1
                End If
            Else
                plain.Append(c) : i += 1
            End If
        End While
        sb.Append(TranslatePlain(plain.ToString(), isDdl, tsql))
        Return sb.ToString()
    End Function

    Private Function TranslatePlain(ByVal s As String, ByVal isDdl As Boolean, ByVal tsql As Boolean) As String
        If s.Length = 0 Then Return s
        Dim collate As String = "COLLATE " & If(tsql, SqlServerCollation, "NOCASE")
        s = s.Replace("&", "||")
        s = Regex.Replace(s, "\blcase\s*\(", "lower(", RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "\bucase\s*\(", "upper(", RegexOptions.IgnoreCase)
        ' Jet, and SQL Server with its default collation, compare lcase/LOWER's result without regard to case:
        ' an expression has no collation in SQLite, a COLLATE joined to it gives it one.
        s = Regex.Replace(s, "\b(lower|upper)\s*\(", "'' " & collate & " || $1(", RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "\bdelete\s+\*\s*from\b", "DELETE FROM", RegexOptions.IgnoreCase)
        If isDdl Then
            s = TextType.Replace(s, Function(t As Match)
                                        Dim name As String = t.Groups(1).Value
                                        If t.Groups(3).Value.ToLowerInvariant() = "max" Then Return "ntext " & collate
                                        If name.ToLowerInvariant() = "memo" Then Return "memo text " & collate
                                        Return t.Value & " " & collate
                                    End Function)
        End If
        Return s
    End Function

End Module
