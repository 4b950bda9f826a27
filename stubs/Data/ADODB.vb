' Stand-in (not the real thing): Microsoft ActiveX Data Objects (ADODB) as the program's
' CreateObject("ADODB.Connection" / "ADODB.Recordset" / "ADODB.Command") sites and the ADODB
' enums use them, over SQLite files (Mono.Data.Sqlite) at the Jet database paths. A recordset
' reads its rows when it opens; AddNew/Update/Delete write them back to the one table it reads.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    <ProgId("ADODB.Connection")>
    Public Class Connection
        Friend Db As SqliteConnection
        Friend TSql As Boolean ' a "sqloledb" connection to the SQL Server stand-in
        Public Property ConnectionString As String = ""
        Public Property Provider As String = "MSDASQL"
        Public Property CursorLocation As Integer = CursorLocationEnum.adUseServer

        Public ReadOnly Property State As Integer
            Get
                Return If(Db Is Nothing, 0, 1)
            End Get
        End Property

        ''' <summary>Opens the Jet database named by a connection string, by a path (after Provider
        ''' is set) or by ConnectionString.</summary>
        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As Object = Nothing, Optional ByVal Password As Object = Nothing, Optional ByVal Options As Integer = -1)
            ' UserID, Password and Options are ignored in this stub; ADO hands the user and
            ' password on to the provider.
            If Db IsNot Nothing Then Throw JetSql.AdoError(JetSql.E_FAIL, "Operation is not allowed when the object is open.")
            If Not String.IsNullOrEmpty(ConnectionString) Then
                If ConnectionString.Contains("=") Then
                    Me.ConnectionString = ConnectionString
                Else
                    Me.ConnectionString = "Provider=" & Provider & ";Data Source=" & ConnectionString
                End If
            End If
            Dim parts As Dictionary(Of String, String) = JetSql.ParseConnectionString(Me.ConnectionString)
            If parts.ContainsKey("Provider") Then Provider = parts("Provider")
            If Provider.StartsWith("sqloledb", StringComparison.OrdinalIgnoreCase) Then
                Try
                    Db = SqlServer.Connect(Me.ConnectionString)
                Catch ex As SqlClient.SqlException
                    Throw JetSql.AdoError(If(ex.Number = 18456, -2147217843, JetSql.E_FAIL), ex.Message)
                End Try
                TSql = True
                Return
            End If
            ' Only sqloledb and Microsoft.Jet.OLEDB open in this stub, and any other name throws
            ' "Provider cannot be found", including the MSDASQL default; ADO opens with any
            ' installed OLE DB provider.
            If Not Provider.StartsWith("Microsoft.Jet.OLEDB", StringComparison.OrdinalIgnoreCase) Then
                Throw JetSql.AdoError(JetSql.E_FAIL, "Provider cannot be found. It may not be properly installed. (" & Provider & ")")
            End If
            Dim source As String = ""
            parts.TryGetValue("Data Source", source)
            Db = JetSql.OpenFile(source)
        End Sub

        Public Sub Close()
            If Db Is Nothing Then Throw JetSql.AdoError(JetSql.E_FAIL, "Operation is not allowed when the object is closed.")
            Db.Close()
            Db = Nothing
        End Sub

        ''' <summary>One level of transaction on this connection (SQLite's BEGIN, COMMIT, ROLLBACK).</summary>
        Public Function BeginTrans() As Integer
            Transaction("BEGIN")
            ' This always returns 1, where ADO returns the new nesting level; a BEGIN inside an
            ' open transaction fails in SQLite instead of nesting.
            Return 1
        End Function

        Public Sub CommitTrans()
            Transaction("COMMIT")
        End Sub

        Public Sub RollbackTrans()
            Transaction("ROLLBACK")
        End Sub

        Private Sub Transaction(ByVal sql As String)
            If Db Is Nothing Then Throw JetSql.AdoError(JetSql.E_FAIL, "Operation is not allowed when the object is closed.")
            Using cmd As SqliteCommand = Db.CreateCommand()
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Runs a statement; a row-returning one gives an open Recordset unless Options has
        ''' adExecuteNoRecords (128).</summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Object
            Return Run(CommandText, Nothing, RecordsAffected, Options)
        End Function

        Friend Function Run(ByVal sql As String, ByVal params As IList(Of Object), ByRef RecordsAffected As Object, ByVal Options As Integer) As Object
            If Db Is Nothing Then Throw JetSql.AdoError(JetSql.E_FAIL, "Operation is not allowed when the object is closed.")
            If Options <> -1 AndAlso (Options And 128) = 128 OrElse Not JetSql.ReturnsRows(sql) Then
                RecordsAffected = JetSql.ExecuteNonQuery(Db, sql, params, TSql)
                If Options <> -1 AndAlso (Options And 128) = 128 Then Return Nothing
                Return New Recordset()
            End If
            Dim rs As New Recordset()
            rs.Load(sql, Me, params)
            RecordsAffected = -1
            Return rs
        End Function
    End Class

    <ProgId("ADODB.Recordset")>
    Public Class Recordset
        Public Property CursorType As Integer = CursorTypeEnum.adOpenForwardOnly
        Public Property LockType As Integer = LockTypeEnum.adLockReadOnly
        Public Property CursorLocation As Integer = CursorLocationEnum.adUseServer
        Public Property ActiveConnection As Object
        Public Property Source As Object
        Public ReadOnly Property Fields As Fields

        Friend Names As New List(Of String)
        Friend DeclTypes As New List(Of String)
        Private _rows As New List(Of Object())
        Private _rowIds As New List(Of Long)
        Private _deleted As New List(Of Boolean)
        Private _table As String
        Private _params As IList(Of Object)
        Private _open As Boolean
        Private _pos As Integer
        Private _edit As Object()
        Private _dirty As Boolean()
        Private _editMode As Integer ' 0 none, 1 editing the current row, 2 a new row (AddNew)

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        Default Public Property Item(ByVal Index As Object) As Object
            Get
                Return Fields.Find(Index)
            End Get
            Set(ByVal value As Object)
                Fields.Find(Index).Value = value
            End Set
        End Property

        Public ReadOnly Property State As Integer
            Get
                Return If(_open, 1, 0)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                CheckOpen()
                Return _pos >= _rows.Count AndAlso _editMode <> 2
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                CheckOpen()
                Return _pos < 0 OrElse (RecordCount = 0 AndAlso _editMode <> 2)
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                CheckOpen()
                ' This counts rows for every cursor type, where ADO gives -1 for a forward-only
                ' cursor.
                Return _deleted.FindAll(Function(d) Not d).Count
            End Get
        End Property

        Public ReadOnly Property EditMode As Integer
            Get
                Return _editMode
            End Get
        End Property

        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As Integer = -1, Optional ByVal LockType As Integer = -1, Optional ByVal Options As Integer = -1)
            If _open Then Throw JetSql.AdoError(JetSql.E_FAIL, "Operation is not allowed when the object is open.")
            If Source IsNot Nothing Then Me.Source = Source
            If ActiveConnection IsNot Nothing Then Me.ActiveConnection = ActiveConnection
            If CursorType <> -1 Then Me.CursorType = CursorType
            If LockType <> -1 Then Me.LockType = LockType
            If TypeOf Me.ActiveConnection Is String Then
                Dim cn As New Connection()
                cn.Open(CStr(Me.ActiveConnection))
                Me.ActiveConnection = cn
            End If
            Dim sql As String = CStr(Me.Source)
            ' A table name (adCmdTable 2, adCmdTableDirect 512, or a bare word) reads the whole table.
            If Options = 2 OrElse Options = 512 OrElse Not sql.Trim().Contains(" ") AndAlso Not JetSql.ReturnsRows(sql) Then sql = "SELECT * FROM [" & sql.Trim().Trim("["c, "]"c) & "]"
            ' All rows are read once here, whatever CursorType says, so unlike ADO's keyset and
            ' dynamic cursors this recordset never sees later changes made through other
            ' connections.
            Load(sql, CType(Me.ActiveConnection, Connection), Nothing)
        End Sub

        ' One table read with no DISTINCT, GROUP BY, join or union: its rows can be written back.
        Private Shared ReadOnly SingleTable As New Regex("^\s*select\s+(.*?)\s+from\s+(\[[^\]]+\]|[^\s,;()\[\]]+)\s*(where\b.*|order\s+by\b.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Friend Sub Load(ByVal sql As String, ByVal cn As Connection, ByVal params As IList(Of Object))
            If cn Is Nothing OrElse cn.Db Is Nothing Then Throw JetSql.AdoError(JetSql.E_FAIL, "Operation is not allowed when the object is closed.")
            ActiveConnection = cn
            Source = sql
            _params = params
            Dim text As String
            Try
                text = JetSql.Prepare(cn.Db, sql, cn.TSql)
            Catch ex As SqliteException
                Throw JetSql.JetError(ex)
            End Try
            Dim blanked As String = Regex.Replace(text, "'([^']|'')*'", "''")
            Dim m As Match = SingleTable.Match(text)
            _table = Nothing
            If m.Success AndAlso SingleTable.IsMatch(blanked) AndAlso Not Regex.IsMatch(blanked, "\b(distinct|group|union|join|having|count|max|min|sum)\b|\(\s*select\b", RegexOptions.IgnoreCase) Then
                ' The rowid goes last, so that ORDER BY 1 still means the first column. A view's rows have
                ' none (NULL): they cannot be written back.
                _table = m.Groups(2).Value
                text = "SELECT " & m.Groups(1).Value & ", rowid AS [__rowid__] FROM " & text.Substring(m.Groups(2).Index)
            End If
            Names.Clear() : DeclTypes.Clear() : _rows.Clear() : _rowIds.Clear() : _deleted.Clear()
            Try
                Using cmd As SqliteCommand = cn.Db.CreateCommand()
                    cmd.CommandText = text
                    JetSql.AddParameters(cmd, params)
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        Dim last As Integer = If(_table Is Nothing, r.FieldCount, r.FieldCount - 1)
                        For k As Integer = 0 To last - 1
                            Names.Add(r.GetName(k))
                            DeclTypes.Add(r.GetDataTypeName(k))
                        Next
                        While r.Read()
                            Dim row(Names.Count - 1) As Object
                            For k As Integer = 0 To row.Length - 1
                                row(k) = ReadValue(r, k)
                            Next
                            _rows.Add(row)
                            _rowIds.Add(If(_table Is Nothing OrElse r.IsDBNull(last), -1L, Convert.ToInt64(r.GetValue(last))))
                            _deleted.Add(False)
                        End While
                    End Using
                End Using
            Catch ex As SqliteException
                Throw JetSql.JetError(ex)
            End Try
            Fields.Reset()
            _pos = 0
            _editMode = 0
            _open = True
        End Sub

        Private Shared Function ReadValue(ByVal r As SqliteDataReader, ByVal k As Integer) As Object
            Try
                Return r.GetValue(k)
            Catch ex As FormatException
                Return r.GetString(k)
            End Try
        End Function

        Public Sub Close()
            CheckOpen()
            If _editMode <> 0 Then Throw JetSql.AdoError(JetSql.E_FAIL, "Operation is not allowed in this context.")
            _open = False
            _rows.Clear()
        End Sub

        Public Sub Requery(Optional ByVal Options As Integer = -1)
            CheckOpen()
            If _editMode <> 0 Then Update()
            Load(CStr(Source), CType(ActiveConnection, Connection), _params)
        End Sub

        Public Sub MoveNext()
            CheckOpen()
            If _editMode <> 0 Then Update()
            If _pos >= _rows.Count Then Throw JetSql.AdoError(JetSql.E_FAIL, "Either BOF or EOF is True, or the current record has been deleted.")
            _pos += 1
            SkipDeleted()
        End Sub

        Private Sub SkipDeleted()
            While _pos < _rows.Count AndAlso _deleted(_pos)
                _pos += 1
            End While
        End Sub

        Public Sub AddNew()
            CheckOpen()
            If _editMode <> 0 Then Update()
            ReDim _edit(Names.Count - 1)
            ReDim _dirty(Names.Count - 1)
            For k As Integer = 0 To _edit.Length - 1
                _edit(k) = DBNull.Value
            Next
            _editMode = 2
        End Sub

        ''' <summary>Writes the new or changed row to the table the recordset reads.</summary>
        Public Sub Update()
            CheckOpen()
            If _editMode = 0 Then Return
            CheckWritable()
            Dim cols As New List(Of String)
            Dim values As New List(Of Object)
            For k As Integer = 0 To Names.Count - 1
                If _dirty(k) Then cols.Add("[" & Names(k) & "]") : values.Add(_edit(k))
            Next
            Dim db As SqliteConnection = CType(ActiveConnection, Connection).Db
            ' The change is written at once even under adLockBatchOptimistic, where ADO keeps it
            ' until UpdateBatch.
            Try
                Using cmd As SqliteCommand = db.CreateCommand()
                    If _editMode = 2 Then
                        If cols.Count = 0 Then
                            cmd.CommandText = "INSERT INTO " & _table & " DEFAULT VALUES"
                        Else
                            cmd.CommandText = "INSERT INTO " & _table & " (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", cols.ConvertAll(Function(c) "?")) & ")"
                        End If
                    Else
                        If cols.Count = 0 Then _editMode = 0 : Return
                        cmd.CommandText = "UPDATE " & _table & " SET " & String.Join(", ", cols.ConvertAll(Function(c) c & " = ?")) & " WHERE rowid = ?"
                        values.Add(_rowIds(_pos))
                    End If
                    JetSql.AddParameters(cmd, values)
                    cmd.ExecuteNonQuery()
                    If _editMode = 2 Then
                        cmd.Parameters.Clear()
                        cmd.CommandText = "SELECT last_insert_rowid()"
                        _rows.Add(_edit) : _rowIds.Add(Convert.ToInt64(cmd.ExecuteScalar())) : _deleted.Add(False)
                        _pos = _rows.Count - 1
                    Else
                        _rows(_pos) = _edit
                    End If
                End Using
            Catch ex As SqliteException
                Throw JetSql.JetError(ex)
            End Try
            _editMode = 0
        End Sub

        Public Sub CancelUpdate()
            CheckOpen()
            ' After AddNew the position moves to EOF, whereas ADO makes the row that was current
            ' before AddNew current again.
            If _editMode = 2 Then _pos = _rows.Count
            _editMode = 0
        End Sub

        ''' <summary>Deletes the current row; it stays current until the next move.</summary>
        Public Sub Delete(Optional ByVal AffectRecords As Integer = 1)
            ' AffectRecords is ignored and only the current row is deleted, as with ADO's default
            ' adAffectCurrent; ADO's other values are not honoured.
            CheckCurrent()
            CheckWritable()
            If _editMode = 2 Then CancelUpdate() : Return
            _editMode = 0
            Try
                JetSql.ExecuteNonQuery(CType(ActiveConnection, Connection).Db, "DELETE FROM " & _table & " WHERE rowid = ?", New Object() {_rowIds(_pos)})
            Catch ex As SqliteException
                Throw JetSql.JetError(ex)
            End Try
            _deleted(_pos) = True
        End Sub

        Private Sub CheckOpen()
            If Not _open Then Throw JetSql.AdoError(JetSql.E_FAIL, "Operation is not allowed when the object is closed.")
        End Sub

        Private Sub CheckCurrent()
            CheckOpen()
            If _editMode <> 2 AndAlso (_pos < 0 OrElse _pos >= _rows.Count OrElse _deleted(_pos)) Then
                Throw JetSql.AdoError(JetSql.E_FAIL, "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            End If
        End Sub

        Private Sub CheckWritable()
            ' Any query other than a plain one-table select, such as a join, cannot be written
            ' back in this stub, whereas Jet under ADO can update many join queries.
            If LockType = LockTypeEnum.adLockReadOnly OrElse _table Is Nothing Then
                Throw JetSql.AdoError(JetSql.E_FAIL, "Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.")
            End If
        End Sub

        Friend Function GetValue(ByVal k As Integer) As Object
            CheckCurrent()
            If _editMode <> 0 Then Return _edit(k)
            Return _rows(_pos)(k)
        End Function

        Friend Sub SetValue(ByVal k As Integer, ByVal value As Object)
            CheckCurrent()
            CheckWritable()
            If _editMode = 0 Then
                _edit = CType(_rows(_pos).Clone(), Object())
                ReDim _dirty(Names.Count - 1)
                _editMode = 1
            End If
            _edit(k) = If(value, DBNull.Value)
            _dirty(k) = True
        End Sub
    End Class

    Public Class Fields
        Implements IEnumerable
        Private ReadOnly _rs As Recordset
        Private ReadOnly _fields As New List(Of Field)

        Friend Sub New(ByVal rs As Recordset)
            _rs = rs
        End Sub

        Friend Sub Reset()
            _fields.Clear()
            For k As Integer = 0 To _rs.Names.Count - 1
                _fields.Add(New Field(_rs, k))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _fields.Count
            End Get
        End Property

        ''' <summary>A field by position or by name (any case).</summary>
        Default Public Property Item(ByVal Index As Object) As Object
            Get
                Return Find(Index)
            End Get
            Set(ByVal value As Object)
                Find(Index).Value = value
            End Set
        End Property

        Friend Function Find(ByVal Index As Object) As Field
                If TypeOf Index Is String Then
                    For Each f As Field In _fields
                        If String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return f
                    Next
                Else
                    Dim k As Integer = CInt(Index)
                    If k >= 0 AndAlso k < _fields.Count Then Return _fields(k)
                End If
                Throw JetSql.AdoError(-2146825023, "Item cannot be found in the collection corresponding to the requested name or ordinal.")
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _fields.GetEnumerator()
        End Function
    End Class

    ''' <summary>One column of the current row. Converts like its Value, as the default member does
    ''' for ADO's COM callers (CStr(rs("x")), rs("x") = "Y").</summary>
    Public Class Field
        Implements IConvertible
        Private ReadOnly _rs As Recordset
        Private ReadOnly _index As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal index As Integer)
            _rs = rs
            _index = index
            Name = rs.Names(index)
        End Sub

        Public Property Name As String

        Public Property Value As Object
            Get
                Return _rs.GetValue(_index)
            End Get
            Set(ByVal v As Object)
                _rs.SetValue(_index, v)
            End Set
        End Property

        ''' <summary>The ADO DataTypeEnum of the column: 202 text, 203 memo, 3 long, 2 integer ...</summary>
        Public ReadOnly Property Type As Integer
            Get
                Dim decl As String = _rs.DeclTypes(_index).ToLowerInvariant()
                If decl.StartsWith("memo") OrElse decl.StartsWith("ntext") OrElse decl.StartsWith("longtext") Then Return 203
                If decl.Contains("char") OrElse decl.StartsWith("text") Then Return 202
                If decl.StartsWith("yesno") OrElse decl.StartsWith("bit") OrElse decl.StartsWith("logical") Then Return 11
                If decl.StartsWith("integer") OrElse decl.StartsWith("smallint") Then Return 2
                If decl.StartsWith("long") OrElse decl.StartsWith("int") OrElse decl.StartsWith("counter") Then Return 3
                If decl.StartsWith("bigint") Then Return 20
                If decl.StartsWith("single") Then Return 4
                If decl.StartsWith("number") OrElse decl.StartsWith("double") OrElse decl.StartsWith("float") Then Return 5
                If decl.StartsWith("date") Then Return 7
                ' An expression: by the type of its value.
                Select Case System.Type.GetTypeCode(If(_rs.EOF, GetType(String), _rs.GetValue(_index).GetType()))
                    Case TypeCode.Int64, TypeCode.Int32 : Return 3
                    Case TypeCode.Double : Return 5
                    Case Else : Return 202
                End Select
            End Get
        End Property

        Public Shared Operator =(ByVal a As Field, ByVal b As Object) As Object
            Return CompilerServices.Operators.CompareObjectEqual(a.Value, b, False)
        End Operator
        Public Shared Operator <>(ByVal a As Field, ByVal b As Object) As Object
            Return CompilerServices.Operators.CompareObjectNotEqual(a.Value, b, False)
        End Operator

        Private Function Conv() As IConvertible
            Dim v As Object = Value
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Return CType(v, IConvertible)
        End Function

        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Conv().GetTypeCode()
        End Function
        Public Function ToBoolean(p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Conv().ToBoolean(p)
        End Function
        Public Function ToChar(p As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Conv().ToChar(p)
        End Function
        Public Function ToSByte(p As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Conv().ToSByte(p)
        End Function
        Public Function ToByte(p As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Conv().ToByte(p)
        End Function
        Public Function ToInt16(p As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Conv().ToInt16(p)
        End Function
        Public Function ToUInt16(p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Conv().ToUInt16(p)
        End Function
        Public Function ToInt32(p As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Conv().ToInt32(p)
        End Function
        Public Function ToUInt32(p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Conv().ToUInt32(p)
        End Function
        Public Function ToInt64(p As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Conv().ToInt64(p)
        End Function
        Public Function ToUInt64(p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Conv().ToUInt64(p)
        End Function
        Public Function ToSingle(p As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Conv().ToSingle(p)
        End Function
        Public Function ToDouble(p As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Conv().ToDouble(p)
        End Function
        Public Function ToDecimal(p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Conv().ToDecimal(p)
        End Function
        Public Function ToDateTime(p As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Conv().ToDateTime(p)
        End Function
        Public Overloads Function ToString(p As IFormatProvider) As String Implements IConvertible.ToString
            Return Conv().ToString(p)
        End Function
        Public Function ToType(t As System.Type, p As IFormatProvider) As Object Implements IConvertible.ToType
            Return Conv().ToType(t, p)
        End Function
    End Class

    <ProgId("ADODB.Command")>
    Public Class Command
        Public Property ActiveConnection As Object
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New Parameters()

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As Integer = 0, Optional ByVal Direction As Integer = 1, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ''' <summary>Runs CommandText with its '?' parameters in order.</summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Object
            ' The Parameters argument is ignored; ADO would use its array as the parameter values
            ' in place of the collection.
            Dim values As New List(Of Object)
            For Each p As Parameter In Me.Parameters
                values.Add(p.Value)
            Next
            ' ActiveConnection must be a Connection object here; ADO also accepts a connection
            ' string, which this cast rejects.
            Return CType(ActiveConnection, Connection).Run(CommandText, values, RecordsAffected, Options)
        End Function
    End Class

    Public Class Parameters
        Implements IEnumerable
        Private ReadOnly _items As New List(Of Parameter)

        Public Sub Append(ByVal Parameter As Object)
            _items.Add(CType(Parameter, Parameter))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Parameter
            Get
                ' A name that matches no parameter gives Nothing in this stub, where ADO raises
                ' item-not-found (3265).
                If TypeOf Index Is String Then Return _items.Find(Function(p) String.Equals(p.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _items(CInt(Index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As Integer
        Public Property Direction As Integer
        Public Property Size As Integer
        Public Property Value As Object
    End Class

End Namespace
