' Maps resource names to table prefixes and per-machine database names, creates a resource's
' default SQL tables, seeds its default settings rows, and checks whether any database object for
' it already exists. In both name lookups a resource of "." stands for the current global
' resource. Table names are built by putting the resource name in front of a fixed suffix inside
' square brackets. Failures while creating tables or checking for existence are logged, not
' raised.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Imports App.SystemReport


Partial Public Class DataHandler

    ''' <summary>
    ''' Unknown resources give an empty prefix. Several resources share a prefix: "Filter" and
    ''' "TempScheduleInfo" both give "Info", and "Shares and Resources" gives "Resource".
    ''' </summary>
    Public Function GetTableResName(ByVal AStr_Resource As String) As String
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                Return "Info"
            Case "DomainList", "ServerList"
                Return "MainDB"
            Case "Domains"
                Return "Dom"
            Case "Resources", "Shares and Resources"
                Return "Resource"
            Case "Reports"
                Return "BR"
            Case "TempScheduleInfo"
                Return "Info"
            Case "Enumerator"
                Return "Enumeration"
            Case "EvalSettings"
                Return "Eval"
            Case "Archive"
                Return "Archive"
            Case "Power Search"
                Return "PowerSearch"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Creates the error, status and comparison tables for one resource through the late-bound
    ''' connection's Execute, with each table name starting with the resource name.
    ''' </summary>
    Public Sub MakeDefaultSQLTablesWithRes(ByRef ObjSqlConnection As Object, ByVal stDBName As String, ByVal strResourceName As String)
        Try
            ' Each "]" is doubled so the name stays inside the bracket quoting. For example,
            ' resource "Res]1" gives the table "[Res]]1tblError]".
            Dim stTableName As String = Replace(strResourceName, "]", "]]")
            ' No recordset is built for the DDL (adExecuteNoRecords).
            For Each stCreate As String In New String() {"Create Table [" & stTableName & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", "Create Table [" & stTableName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", "Create Table [" & stTableName & "tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)"}
                ' Each Create Table is tried on its own, so one failing does not skip the others.
                Try
                    ObjSqlConnection.Execute(stCreate, , adExecuteNoRecords)
                Catch oCreate As Exception
                    WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTablesWithRes")
                End Try
            Next
        Catch oExec As Exception
            ' The error is only logged, never rethrown.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTablesWithRes")
        End Try
    End Sub

    ''' <summary>
    ''' Seeds default rows into the tip and custom-property settings tables, but only when those
    ''' tables are empty. On a SQL back end a forward-only recordset is opened directly; other back
    ''' ends go through OpenRecordsetEx.
    ''' </summary>
    Private Sub EnsureDefaultSettingRows(ByRef oDBConnection As Object, ByVal stResourceName As String)
        Dim oDBCommand As Object = Nothing
        Dim stTableName As String = Replace(stResourceName, "]", "]]")
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            oDBCommand = CreateObject("ADODB.Recordset")
            oDBCommand.Open("Select * from [" & stTableName & "tblTipSetting]", oDBConnection, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockOptimistic)
        Else
            OpenRecordsetEx(oDBConnection, oDBCommand, "Select * from [" & stTableName & "tblTipSetting]")
        End If

        ' EOF and BOF both true means the query returned no rows, so exactly one 'Y' row is added;
        ' a table that already has rows is left alone.
        If oDBCommand.EOF And oDBCommand.bof Then
            oDBConnection.execute("insert into [" & stTableName & "tblTipSetting] values ('Y')", , adExecuteNoRecords)
        End If
        ' The same recordset object is reopened for the next table, so it is closed here first.
        oDBCommand.Close()


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            oDBCommand.Open("Select * from [" & stTableName & "tblCustomPropertySettings]", oDBConnection, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockOptimistic)
        Else
            OpenRecordsetEx(oDBConnection, oDBCommand, "Select * from [" & stTableName & "tblCustomPropertySettings]")
        End If
        ' The recordset is not moved or requeried between these checks, so all five give the same
        ' answer. An empty table gets all five default settings, each set to 'Y', and a non-empty
        ' table gets none of them.
        If oDBCommand.EOF And oDBCommand.bof Then
            oDBConnection.execute("insert into [" & stTableName & "tblCustomPropertySettings] values ('ShowActionPane','Y')", , adExecuteNoRecords)
        End If
        If oDBCommand.EOF And oDBCommand.bof Then
            oDBConnection.execute("insert into [" & stTableName & "tblCustomPropertySettings] values ('AutoHideMode','Y')", , adExecuteNoRecords)
        End If
        If oDBCommand.EOF And oDBCommand.bof Then
            oDBConnection.execute("insert into [" & stTableName & "tblCustomPropertySettings] values ('ActionPaneAlertMSG','Y')", , adExecuteNoRecords)
        End If
        If oDBCommand.EOF And oDBCommand.bof Then
            oDBConnection.execute("insert into [" & stTableName & "tblCustomPropertySettings] values ('ShowConfigPane','Y')", , adExecuteNoRecords)
        End If
        If oDBCommand.EOF And oDBCommand.bof Then
            oDBConnection.execute("insert into [" & stTableName & "tblCustomPropertySettings] values ('Startup','Y')", , adExecuteNoRecords)
        End If

        oDBCommand.Close()
        oDBCommand = Nothing
    End Sub

    ''' <summary>
    ''' Builds a database name tied to this computer. For example, "Reports" on machine "PC1" gives
    ''' "NTFSSecurityAuditor-PC1". "Archive" and unknown resources give an empty string, and no
    ''' suffix is added to it.
    ''' </summary>
    Public Function SingleSQLDbName(Optional ByVal AStr_Resource As String = ".") As String
        SingleSQLDbName = String.Empty
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Domains", "Resources", "Shares and Resources", "Reports", "Enumerator", "EvalSettings", "Power Search"
                SingleSQLDbName = "NTFSSecurityAuditor"
            Case "TempScheduleInfo"
                SingleSQLDbName = "NTFSSecurityAuditortmpSchduleInfo"
        End Select
        If Not String.IsNullOrEmpty(SingleSQLDbName) Then SingleSQLDbName &= "-" & My.Computer.Name
        Return SingleSQLDbName
    End Function

    ''' <summary>
    ''' The first argument is used as a connection: its Execute runs a count of sys.objects whose
    ''' names begin with the resource name. The function returns False when the count is zero, when
    ''' the recordset is not open, or when an error is logged.
    ''' </summary>
    Private Function ResourceTableExists(ByVal objResRecordset As Object, ByRef stResourceName As String) As Boolean
        Dim objRecordset As Object = Nothing
        Try
            ResourceTableExists = False
            objRecordset = CreateObject("ADODB.Recordset")
            Dim stQuery As String
            ' LIKE with a trailing "%" matches any object whose name starts with the resource
            ' name, such as its tblError or tblStatus tables.
            stQuery = "Select count(*) as FldCount from sys.objects where name like " & DatabaseHelpers.Quotes(stResourceName & "%")
            ' The recordset returned by Execute replaces the one created above.
            objRecordset = objResRecordset.Execute(stQuery)
            If objRecordset.state Then
                If objRecordset.Fields("FldCount").Value = 0 Then
                    ResourceTableExists = False
                ElseIf objRecordset.Fields("FldCount").Value > 0 Then
                    ResourceTableExists = True
                End If
            End If
        Catch oExec As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ResourceTableExistsSQL")
        End Try
        ' This close sits after the Try block, so it also runs when the query failed but a
        ' recordset object exists.
        If objRecordset IsNot Nothing Then
            If objRecordset.state Then objRecordset.Close()
        End If
        Exit Function
    End Function
End Class
