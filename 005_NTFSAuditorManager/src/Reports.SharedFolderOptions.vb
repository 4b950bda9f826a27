' Reads shared-folder and folder-permission report settings from a report store and writes report
' status rows to it, branching on ADConnectionManager.BackEndDatabase between an Access (Jet OLE
' DB) store and a SQL Server store. GetSelectedSharedFolders turns the folders stored for a report
' into a filter expression that a caller can put into a WHERE clause.
' GetFolderOptionsForSharedFolder and LoadFolderPermissionOptions return their settings through
' ByRef arguments, matching rows by TaskName when IsSearchReport is set and by ReportID otherwise.
' SetFolderPermissionReportStatus inserts one tblstatus row. On SQL Server every table name is
' prefixed with _dataHandler.Gstr_TableTimeStamp, and errors raised in the main bodies are logged
' through mGlob.WriteToLog rather than passed to the caller.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports NTFSAuditorCommon
Imports App.SystemReport

Partial Public Class Reports

    ''' <summary>
    ''' Always reads the Access file given by _dataHandler.DbName("Reports"), whatever the backend
    ''' setting. The query always selects on [Folder Path]; sFolderNameFiledParam only names the
    ''' field used in the returned text. For example, stored folders X and Y give "((F like %X%) or
    ''' (F like %Y%))", where F is the parameter and each pattern is quoted by
    ''' DatabaseHelpers.Quotes. No rows, or an error, give an empty result.
    ''' </summary>
    Private Function GetSelectedSharedFolders(ByRef strSharedRepID As String, Optional ByVal sFolderNameFiledParam As String = "[Folder Path]") As String
        On Error GoTo Err_Handler
        Dim rs As Object, DB As Object
        Dim strReturn As String
        Dim strSQL As String

        strSQL = ""
        strReturn = ""
        rs = CreateObject("ADODB.Recordset")
        DB = CreateObject("ADODB.Connection")

        strReturn = vbNullString
        'Open Shared Path List
        DB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
        rs.Open("Select [Folder Path] from tblSharedFoldersList where [ReportID] = " & DatabaseHelpers.Quotes(strSharedRepID), DB, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
        Do While Not rs.EOF
            ' The IIf keeps " or " off the front of the first term. The % on both sides makes this
            ' a substring match, so a stored path also matches its subfolders and any longer path
            ' that contains it.
            strSQL = strSQL & IIf(strSQL = "", "", " or ") & "(" & sFolderNameFiledParam & " like " & DatabaseHelpers.Quotes("%" & rs("folder path").Value & "%") & ")"
            rs.MoveNext()
        Loop
        ' The outer parentheses keep the OR group whole when a caller ANDs it with other
        ' conditions.
        If strSQL <> "" Then strReturn = "(" & strSQL & ")"
' Reached both on a normal finish and through Resume after an error, so the recordset and
' connection are closed in either case.
Exit_Err:
        GetSelectedSharedFolders = strReturn
        If Not rs Is Nothing Then
            DatabaseHelpers.CloseRecordset(rs)
        End If
        If Not DB Is Nothing Then
            DatabaseHelpers.CloseConnection(DB)
        End If
        Exit Function
Err_Handler:
        mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "GetSelectedSharedFolders")
        strReturn = vbNullString
        Resume Exit_Err
    End Function

    ''' <summary>
    ''' bIncludeSubFolders and iLevel are reset to False and 0 before any lookup, so a missing row,
    ''' a closed connection or an unknown backend leaves those defaults. sDomainName is not reset
    ''' and keeps the caller's value in those cases. Only the first matching row is read.
    ''' </summary>
    Private Sub GetFolderOptionsForSharedFolder(ByRef vSharedFolder As Object, ByVal strDBConnectionName As String, ByVal strSharedRepID As String, ByRef bIncludeSubFolders As Boolean, ByRef iLevel As Short, ByRef sDomainName As String)
        'This sub is used to get any report items that are specified in the table tblSharedFoldersList for this repID

        Dim DB As Object = Nothing
        Dim rs As Object = Nothing
        Dim strSQL As String = String.Empty

        Try
            bIncludeSubFolders = False
            iLevel = 0

            ' Any other BackEndDatabase value reads nothing and leaves the defaults.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then   'Access database

                DB = CreateObject("ADODB.Connection")

                DB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBConnectionName)
                ' ADO State is an integer (0 when closed), and Option Strict Off lets it act as
                ' the Boolean test.
                If DB.State Then
                    rs = CreateObject("ADODB.Recordset")
                    strSQL = String.Empty
                    If IsSearchReport Then
                        strSQL = "SELECT * FROM [tblSharedFoldersList] WHERE [Folder Path] = " & DatabaseHelpers.Quotes(vSharedFolder) & " AND [TaskName] = " & DatabaseHelpers.Quotes(strSharedRepID)
                    Else
                        strSQL = "SELECT * FROM [tblSharedFoldersList] WHERE [Folder Path] = " & DatabaseHelpers.Quotes(vSharedFolder) & " AND [ReportID] = " & DatabaseHelpers.Quotes(strSharedRepID)
                    End If
                    rs.Open(strSQL, DB, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly)
                    If rs.State Then
                        If Not rs.EOF Then

                            ' These values are assigned through late binding. A Null column raises
                            ' a conversion error that lands in the Catch, and any outputs assigned
                            ' before that point keep their new values.
                            bIncludeSubFolders = rs("Include subFolders").Value
                            iLevel = rs("Folder Level").Value
                            sDomainName = rs("DomainName").Value

                        End If

                        rs.Close()
                    End If
                    DB.Close()
                End If

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                ' On SQL Server the connection and recordset come from the mGlob helpers, and
                ' strDBConnectionName is handed to OpenDBConnectionEx rather than placed in a Jet
                ' connection string.
                mGlob.OpenDBConnectionEx(DB, strDBConnectionName)
                If DB.State Then
                    strSQL = String.Empty

                    If IsSearchReport Then
                        strSQL = "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList] WHERE [Folder Path] = " & DatabaseHelpers.Quotes(vSharedFolder) & " AND [TaskName] = " & DatabaseHelpers.Quotes(strSharedRepID)

                    Else
                        strSQL = "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList] WHERE [Folder Path] = " & DatabaseHelpers.Quotes(vSharedFolder) & " AND [ReportID] = " & DatabaseHelpers.Quotes(strSharedRepID)
                    End If
                    mGlob.OpenRecordsetEx(DB, rs, strSQL)
                    If rs.State Then
                        If Not rs.EOF Then
                            bIncludeSubFolders = rs("Include subFolders").Value
                            iLevel = rs("Folder Level").Value
                            sDomainName = rs("DomainName").Value

                        End If

                        rs.Close()
                    End If
                    DB.Close()
                End If

            End If

        Catch ex As Exception
            ' The Catch closes only objects that exist and are still open, then clears both
            ' references before logging.
            If Not rs Is Nothing Then
                If rs.State Then
                    rs.Close()
                End If
            End If

            If Not DB Is Nothing Then
                If DB.State Then
                    DB.Close()
                End If
            End If

            DB = Nothing
            rs = Nothing
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAudtor-Manager-modglob", "GetFolderOptionsForSharedFolder")
        End Try

    End Sub

    ''' <summary>
    ''' Only bAppendAll is reset to False. The other flags keep the caller's values unless a
    ''' matching row sets them. Each flag is True only when its column holds exactly "Y". bAppendAll
    ''' is driven by the "Hide Identical Permissions" column.
    ''' </summary>
    Private Sub LoadFolderPermissionOptions(ByVal strDBConnectionName As String, ByVal strRepID As String, ByRef bAppendAll As Boolean, ByRef bIncludeFiles As Boolean, ByRef bIncludeMembership As Boolean, ByRef bIncludeSID As Boolean)
        On Error GoTo ErrHandler

        Dim DB As Object
        Dim rs As Object
        Dim strSQL As String

        bAppendAll = False

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then       'ACCESS DATABASE

            If DatabaseHelpers.OpenConnection(DB, strDBConnectionName) Then

                strSQL = String.Empty

                If IsSearchReport Then
                    strSQL = "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [TaskName] = " & DatabaseHelpers.Quotes(strRepID)

                Else
                    strSQL = "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [ReportID] = " & DatabaseHelpers.Quotes(strRepID)
                End If
                If DatabaseHelpers.OpenRecordSet(rs, strSQL, DB, DatabaseHelpers.AdoCursorType.adOpenForwardOnly, DatabaseHelpers.AdoLockType.adLockReadOnly, DatabaseHelpers.AdoCursorLocation.adUseServer) Then

                    If Not rs.EOF Then
                        bAppendAll = IIf(rs("Hide Identical Permissions").Value = "Y", True, False)
                        bIncludeMembership = IIf(rs("Include Membership").Value = "Y", True, False)
                        bIncludeSID = IIf(rs("Include SID").Value = "Y", True, False)

                        ' On Access, Include Files is read only for search reports, while
                        ' Membership and SID are read for both kinds of report.
                        If IsSearchReport Then
                            bIncludeFiles = IIf(rs("Include Files").Value = "Y", True, False)
                        End If


                    End If

                    DatabaseHelpers.CloseRecordset(rs)
                End If

                DatabaseHelpers.CloseConnection(DB)
            End If


        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then 'SqlServer

            If mGlob.OpenDBConnectionEx(DB, strDBConnectionName) Then

                strSQL = String.Empty

                If IsSearchReport Then

                    strSQL = "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions] " & " WHERE [TaskName] = " & DatabaseHelpers.Quotes(strRepID)
                Else
                    strSQL = "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions] " & " WHERE [ReportID] = " & DatabaseHelpers.Quotes(strRepID)
                End If

                ' The Power Search store's table has no Membership or SID columns, so on SQL
                ' Server search reports keep the caller's values for them.
                If mGlob.OpenRecordsetEx(DB, rs, strSQL) Then
                    If Not rs.EOF Then

                        bAppendAll = IIf(rs("Hide Identical Permissions").Value = "Y", True, False)
                        ' On SQL Server the two kinds of report read different columns: search
                        ' reports read only Include Files, and other reports read Membership and
                        ' SID.
                        If IsSearchReport Then
                            bIncludeFiles = IIf(rs("Include Files").Value = "Y", True, False)
                        Else
                            bIncludeMembership = IIf(rs("Include Membership").Value = "Y", True, False)
                            bIncludeSID = IIf(rs("Include SID").Value = "Y", True, False)
                        End If

                    End If

                    mGlob.CloseRecordsetEx(rs)
                End If
                mGlob.CloseDBConnectionEx(DB)
            End If
        End If

' No Exit Sub comes before this label, so it also runs after a normal finish. The Err.Number test
' keeps the log to real errors. The cleanup below then runs on both paths: on Access it closes
' only what is still open, and on SQL Server it calls the close helpers again.
ErrHandler:
        If Err.Number <> 0 Then mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "LoadFolderPermissionOptions")
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Not rs Is Nothing Then
                If rs.State Then
                    rs.Close()
                End If
            End If

            If Not DB Is Nothing Then
                If DB.State Then
                    DB.Close()
                End If
            End If

            DB = Nothing
            rs = Nothing
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            mGlob.CloseRecordsetEx(rs)
            mGlob.CloseDBConnectionEx(DB)
        End If
    End Sub

    ''' <summary>
    ''' Appends one status row holding the folder, report name, status, window handle and report
    ''' date. The date goes through DatabaseHelpers.Quotes, while the four text values are embedded
    ''' after their quotes are doubled.
    ''' </summary>
    Private Sub SetFolderPermissionReportStatus(ByRef strFolder As String, ByRef strReportName As String, ByRef strConnectionName As String, ByRef sStatus As String, ByRef strCurrentWindowHandle As String, ByVal dtReportDate As String)
        On Error GoTo Err_Handler

        Dim DB As Object
        Dim strSQL As String
        Dim Cmd As SqlCommand
        Dim oSQLServerDB1 As New SqlConnection


        ' The ADODB connection is created before the backend check, so Exit_Err always has an
        ' object to close, even when the backend matches neither option.
        DB = CreateObject("ADODB.Connection")
        strSQL = strReportName


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then       'ACCESS DATABASE

            If DatabaseHelpers.OpenConnection(DB, strConnectionName) Then
                ' Single quotes are doubled to keep the values inside their SQL literals.
                DB.Execute("insert into tblstatus ([Folder Path], [ReportName], [ReportStatus],[CurrentWindowHandle],[ReportDate])  values('" & Replace(strFolder, "'", "''") & "','" & Replace(strReportName, "'", "''") & "','" & Replace(sStatus, "'", "''") & "','" & Replace(strCurrentWindowHandle, "'", "''") & "'," & DatabaseHelpers.Quotes(dtReportDate) & ")", , mGlob.adExecuteNoRecords)
                DatabaseHelpers.CloseConnection(DB)
            End If


        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then       'SQL SERVER DATABASE
            If mGlob.OpenDBConnectionEx(DB, strConnectionName) Then
                ' Same columns and quoting as the Access insert, but aimed at the
                ' timestamp-prefixed status table through the mGlob connection helpers.
                DB.Execute("insert into [" & _dataHandler.Gstr_TableTimeStamp & "tblstatus] ([Folder Path], [ReportName], [ReportStatus],[CurrentWindowHandle],[ReportDate])  values('" & Replace(strFolder, "'", "''") & "','" & Replace(strReportName, "'", "''") & "','" & Replace(sStatus, "'", "''") & "','" & Replace(strCurrentWindowHandle, "'", "''") & "'," & DatabaseHelpers.Quotes(dtReportDate) & ")", , mGlob.adExecuteNoRecords)
                mGlob.CloseDBConnectionEx(DB)
            End If
        End If

' Runs after success and after a logged error alike, so the connection is closed through
' DatabaseHelpers.CloseConnection on both paths and for either backend.
Exit_Err:
        If Not DB Is Nothing Then
            Call DatabaseHelpers.CloseConnection(DB)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Cmd = Nothing
            mGlob.CloseDBConnectionEx(oSQLServerDB1)

        End If
        Exit Sub

' The error is logged and not raised, so a caller cannot tell whether the status row was written.
Err_Handler:
        mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "SetFolderPermissionReportStatus")
        Resume Exit_Err
    End Sub

End Class
