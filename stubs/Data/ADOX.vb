' Stand-in (not the real thing): ADOX (Microsoft ADO Extensions for DDL) as the program uses it:
' Catalog.Create makes a new Jet database, here an SQLite file at that path; Tables lists its
' tables by Name and Type.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace ADOX

    <ProgId("ADOX.Catalog")>
    Public Class Catalog
        Private _cn As ADODB.Connection

        ''' <summary>Creates the database file; like Jet, fails when the file exists.</summary>
        Public Function Create(ByVal ConnectString As String) As Object
            Dim parts As Dictionary(Of String, String) = JetSql.ParseConnectionString(ConnectString)
            Dim source As String = ""
            parts.TryGetValue("Data Source", source)
            If File.Exists(JetSql.LocalPath(source.Trim())) Then Throw JetSql.AdoError(-2147217897, "Database already exists.")
            Dim cn As New ADODB.Connection()
            cn.Open(ConnectString)
            JetSql.ExecuteNonQuery(cn.Db, "PRAGMA user_version = 1")
            _cn = cn
            Return cn
        End Function

        Public Property ActiveConnection As Object
            Get
                Return _cn
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is String Then
                    _cn = New ADODB.Connection()
                    _cn.Open(CStr(value))
                Else
                    _cn = CType(value, ADODB.Connection)
                End If
            End Set
        End Property

        Public ReadOnly Property Tables As Tables
            Get
                Dim list As New Tables()
                Dim rs As ADODB.Recordset = CType(_cn.Execute("SELECT name, type FROM sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' ORDER BY name"), ADODB.Recordset)
                While Not rs.EOF
                    list.Add(New Table With {.Name = CStr(rs.Fields.Find("name").Value), .Type = If(CStr(rs.Fields.Find("type").Value) = "view", "VIEW", "TABLE")})
                    rs.MoveNext()
                End While
                Return list
            End Get
        End Property
    End Class

    Public Class Tables
        Inherits List(Of Table)
    End Class

    <ProgId("ADOX.Table")>
    Public Class Table
        Public Property Name As String
        Public Property Type As String = "TABLE"
    End Class

End Namespace
