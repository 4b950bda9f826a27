' Maps resource names to per-machine SQL database names and prepares those databases through
' late-bound ADO and ADOX objects. It seeds the key-list table, creates the default error, status
' and comparison tables, and checks whether a table, object or column list can be found.
' SeedPrimaryKeyList and MakeDefaultSQLTables work on a connection the caller has already opened
' and leave it open. TableExists2 and CanReadColumns take a connection string and open and close
' their own connection. ObjectExists runs on the caller's connection.
Option Strict Off
Option Explicit On

Imports NTFSAuditorCommon
Imports App.SystemReport

Partial Public Class DataHandler

    ''' <summary>
    ''' Picks a database base name from the resource, then makes it machine-specific. For example,
    ''' "Domains" on a computer named HOST1 gives "NTFSAUDITORDom-HOST1", while "Power Search" or
    ''' any unknown name gives an empty string.
    ''' </summary>
    Public Function SQLDbName(ByVal AStr_Resource As String) As String
        Dim stDBName As String
        ' "." stands for the current resource held in GStr_Resource, so that value takes part in
        ' the Select Case instead.
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                stDBName = "NTFSAUDITORInfo"
            Case "DomainList", "ServerList"
                stDBName = "NTFSAUDITORMainDB"
            Case "Domains"
                stDBName = "NTFSAUDITORDom"
            Case "Resources", "Shares and Resources"
                stDBName = "NTFSAUDITORResource"
            Case "Reports"
                stDBName = "NTFSAUDITORBR"
            Case "TempScheduleInfo"
                stDBName = "NTFSSecurityAuditortmpSchduleInfo"
            Case "Enumerator"
                stDBName = "NTFSAUDITOREnumeration"
            Case "EvalSettings"
                stDBName = "NTFSAUDITOREval"
            Case "Archive"
                stDBName = "NTFSAUDITORArchive"
            Case "Power Search"
                stDBName = ""
            Case Else
                stDBName = ""
        End Select
        ' The computer-name suffix is added only when a name was matched, so callers can test for
        ' an empty result to detect that no database applies.
        If Not String.IsNullOrEmpty(stDBName) Then stDBName = stDBName & "-" & My.Computer.Name
        Return stDBName
    End Function

    ''' <summary>
    ''' Fills tblPrimaryKeyList with default rows on the caller's open connection, but only when the
    ''' table holds no rows at all. A table with even one row receives none of the defaults, and
    ''' repeated calls add no duplicates.
    ''' </summary>
    Private Sub SeedPrimaryKeyList(ByRef ObjSqlConnection As Object)
        Dim ObjRecordset As Object = Nothing
        ObjRecordset = CreateObject("ADODB.Recordset")
        ObjRecordset.Open("Select * from tblPrimaryKeyList", ObjSqlConnection, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockOptimistic)
        ' A freshly opened recordset has both EOF and BOF true only when the query returned no
        ' rows, so this is the emptiness test.
        If ObjRecordset.EOF And ObjRecordset.bof Then
            ' Each row has twelve values: the report or category name, its kind, then ten key
            ' columns padded with empty strings.
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folderpath','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folderpath','','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folderpath','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','b','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','','','','','','','','')", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','c','d','','','','','','')", , mGlob.adExecuteNoRecords)
        End If
        ' Only the recordset is closed here; the connection is left open because the caller owns
        ' it.
        ObjRecordset.Close()
        ObjRecordset = Nothing
    End Sub

    ''' <summary>
    ''' Creates the error, status and comparison tables on the caller's connection; the stDBName
    ''' argument is not read by this body.
    ''' </summary>
    Public Sub MakeDefaultSQLTables(ByRef ObjSqlConnection As Object, ByVal stDBName As String)
        Try
            ' All three statements share one Try block. If an earlier statement fails, for
            ' instance because the table already exists, the later tables are not attempted, and
            ' the failure is only logged.
            ObjSqlConnection.Execute("Create Table [tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("Create Table [tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , mGlob.adExecuteNoRecords)
            ObjSqlConnection.Execute("Create Table [tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , mGlob.adExecuteNoRecords)
        Catch ex As Exception
            ' In VB the Err object is filled from the caught exception, so the number and
            ' description logged here are those of the failed Execute.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTables")
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when a base table with exactly this name appears in the ADOX catalog reached
    ''' through StrCon. An empty connection string or a failed connection returns False.
    ''' </summary>
    Private Function TableExists2(ByVal StrCon As String, ByRef stTableName As String) As Boolean
        Dim objCatalog As Object
        Dim obj1Table As Object
        Dim ObjCon As Object = Nothing
        Dim FoundTable As Boolean
        FoundTable = False
        If Len(StrCon) = 0 Then
            Exit Function
        End If
        objCatalog = CreateObject("ADOX.Catalog")
        obj1Table = CreateObject("ADOX.Table")
        If OpenDBConnectionEx(ObjCon, StrCon) Then
            objCatalog.ActiveConnection = ObjCon
            ' The ADOX.Table created above is simply replaced by each catalog entry. The loop runs
            ' over every table without stopping early, and a match only ever sets FoundTable to
            ' True.
            For Each obj1Table In objCatalog.Tables
                ' Only entries whose Type is "TABLE" are compared, so views and system tables with
                ' the same name do not count.
                If obj1Table.Type = "TABLE" Then
                    If obj1Table.Name = stTableName Then
                        FoundTable = True
                    End If
                End If
            Next
            objCatalog = Nothing
            obj1Table = Nothing
            ObjCon.Close()
            ObjCon = Nothing
        End If
        TableExists2 = FoundTable
    End Function

    ''' <summary>
    ''' Counts the rows in sys.objects with the given name on the caller's open connection. Objects
    ''' of any kind match, not just tables, and the connection is not closed here.
    ''' </summary>
    Private Function ObjectExists(ByVal ObjCon As Object, ByRef stTableName As String) As Boolean
        Dim ObjRecordset As Object = Nothing
        Dim stpSql As String
        Dim fndTable As Boolean
        fndTable = False
        ObjRecordset = CreateObject("ADODB.Recordset")
        ' The name is passed through DatabaseHelpers.Quotes before being put into the SQL text.
        stpSql = "Select count(*) as FldCount from sys.objects where name = " & DatabaseHelpers.Quotes(stTableName)
        ObjRecordset = ObjCon.Execute(stpSql)
        ' If the recordset returned by Execute is not open, fndTable keeps its initial False.
        If ObjRecordset.state Then
            If ObjRecordset("FldCount").Value = 0 Then
                fndTable = False
            ElseIf ObjRecordset("FldCount").Value > 0 Then
                fndTable = True
            End If
            ObjRecordset.Close()
        End If
        ObjectExists = fndTable
    End Function

    ''' <summary>
    ''' Answers whether the column list in stFldName can be selected from stTableName, by trying to
    ''' open "Select &lt;fields&gt; from &lt;table&gt;". The field text is inserted as given, so a
    ''' comma-separated list is tested as a whole.
    ''' </summary>
    Private Function CanReadColumns(ByVal StrCon As String, ByRef stTableName As String, ByRef stFldName As String) As Boolean
        ' Any runtime error jumps to EH. The result starts as True, so the handler decides which
        ' errors turn it False.
        On Error GoTo EH
        Dim ObjRs As Object = Nothing
        Dim objcon As Object = Nothing
        CanReadColumns = True
        If OpenDBConnectionEx(objcon, StrCon) Then
            ' The return value of OpenRecordsetEx alone decides the answer on the normal path.
            If OpenRecordsetEx(objcon, ObjRs, "Select " & stFldName & " from " & stTableName) Then
                CanReadColumns = True
            Else
                CanReadColumns = False
            End If
        Else
            CanReadColumns = False
        End If
        ' State is nonzero only for open objects, so only open ones are closed, and only if they
        ' were created.
        If ObjRs IsNot Nothing AndAlso ObjRs.State <> 0 Then ObjRs.Close()
        If objcon IsNot Nothing AndAlso objcon.State <> 0 Then objcon.Close()
        objcon = Nothing
        ObjRs = Nothing
        Exit Function
EH:
        ' Only this specific error number turns the result False. Any other error leaves the
        ' initial True in place, and the handler then just cleans up the recordset and connection.
        If Err.Number = -2147217904 Then
            CanReadColumns = False
        End If
        If Not ObjRs Is Nothing Then
            If ObjRs.State <> 0 Then
                ObjRs.Close()
            End If
            ObjRs = Nothing
        End If
        If Not objcon Is Nothing Then
            If objcon.State <> 0 Then
                objcon.Close()
            End If
            objcon = Nothing
        End If
    End Function

End Class
