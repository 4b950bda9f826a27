' Reads the saved settings of a named search task back from the power-search database: the
' selected common, basic and advanced permission names, the report's header values and its list of
' shared folders. Every method follows the same sequence. It picks the backend from
' ADConnectionManager.BackEndDatabase, opens a connection and a recordset filtered on TaskName,
' copies rows into ByRef outputs, then closes the recordset and the connection with the routines
' that match that backend. Errors are logged, not rethrown, so callers see only what was filled
' before a failure.
Imports System.String
Imports System.Data.SqlClient
Imports System.IO

Imports System.IO.Path
Imports System.IO.File
Imports System.Security.Principal
Imports Microsoft.Win32
Imports NTFSSecurityAuditorManager.ErrLogger
Imports NTFSAuditorCommon.Collection
Imports NTFSSecurityAuditor.GroupSummaryReportDetailswrapper

Imports NTFSAuditorManager
Imports System.Management
Imports NTFSSecurityAuditor.DirViewStruct
Imports VSSComponent

Imports Pelvera.Common
Imports Pelvera.DirectoryServices
Imports Pelvera.Office.Excel
Imports Pelvera.Win.Structures
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace ReportScheduling
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
Partial Module DatabaseHelper

    ''' <summary>
    ''' Appends the Name of each tblSelectedCommonPermissions row for strTaskName to
    ''' lstSelectedAllowPerm. The list is not cleared first, so entries from earlier calls stay. A
    ''' name already present is skipped by the case-sensitive Contains check: rows A, B, A add only
    ''' A and B. If the connection or recordset does not open, the list is left untouched.
    ''' </summary>
    Public Sub GetSelectedCommonPermissions(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Dim oConnection As Object = Nothing
        Dim Orecordset As Object = Nothing
        Dim blnOpencon As Boolean = False, Rst As Boolean = False, strPermissionType As String
        Try
            ' The MDB branch creates an ADODB.Connection for OpenConnection to open against
            ' DbName. The other branch passes oConnection, still Nothing, to OpenDBConnectionEx
            ' with SingleSQLDbName.
            If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                oConnection = CreateObject("ADODB.Connection")
                blnOpencon = OpenConnection(oConnection, StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnOpencon = OpenDBConnectionEx(oConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnOpencon Then
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    Orecordset = CreateObject("ADODB.Recordset")
                    ' The task name is joined into the WHERE clause after passing through Quotes.
                    ' A forward-only cursor suffices because rows are read once, in order.
                    Rst = OpenRecordSet(Orecordset, "Select * from [tblSelectedCommonPermissions] where [TaskName]=" & Quotes(strTaskName), oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    ' On the non-MDB backend the table name is the GetTableResName prefix followed
                    ' by the base name. For a prefix P this gives [PtblSelectedCommonPermissions].
                    Rst = NTFSAuditorCommon.mGlob.OpenRecordsetEx(oConnection, Orecordset, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSelectedCommonPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If

                ' Rows are read and the recordset is closed only inside this block, so a failed
                ' open leaves just the connection to close.
                If Rst Then
                    While (Not (Orecordset.Eof))
                        If Not IsDBNull(Orecordset("Type").value.ToString()) Then
                            strPermissionType = Orecordset("Type").value.ToString()
                            ' A NULL Name reads as an empty string through ToString, so at most
                            ' one empty entry can be added.
                            If Not lstSelectedAllowPerm.Contains(Orecordset("Name").value.ToString()) Then
                                lstSelectedAllowPerm.Add(Orecordset("Name").value.ToString())
                            End If
                        End If
                        ' Without this MoveNext the loop would never reach Eof.
                        Orecordset.Movenext()
                    End While
                    ' The close routine must match the backend that opened the recordset. On MDB,
                    ' CloseRecordset also receives True as its second argument.
                    If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(Orecordset, True)
                    Else
                        CloseRecordsetEx(Orecordset)
                    End If
                End If
                ' The connection is closed after its recordset, reversing the order in which they
                ' were opened.
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        Catch ex As Exception
            ' In a VB Catch block the Err object holds the caught exception's number and
            ' description, which are logged under this method's name; the exception itself goes no
            ' further.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSelectedCommonPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as GetSelectedCommonPermissions, reading Name values from
    ''' tblSelectedBasicPermissions. Because each reader checks Contains against the whole list,
    ''' passing one list to several readers yields a merged set without repeated names.
    ''' </summary>
    Public Sub GetSelectedBasicPermissions(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Dim oConnection As Object = Nothing
        Dim Orecordset As Object = Nothing
        Dim blnOpencon As Boolean = False, Rst As Boolean = False, strPermissionType As String
        Try
            If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                oConnection = CreateObject("ADODB.Connection")
                blnOpencon = OpenConnection(oConnection, StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnOpencon = OpenDBConnectionEx(oConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnOpencon Then
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    Orecordset = CreateObject("ADODB.Recordset")
                    Rst = OpenRecordSet(Orecordset, "Select * from [tblSelectedBasicPermissions] where [TaskName]=" & Quotes(strTaskName), oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    Rst = NTFSAuditorCommon.mGlob.OpenRecordsetEx(oConnection, Orecordset, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSelectedBasicPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If

                If Rst Then
                    While (Not (Orecordset.Eof))
                        If Not IsDBNull(Orecordset("Type").value.ToString()) Then
                            strPermissionType = Orecordset("Type").value.ToString()
                            If Not lstSelectedAllowPerm.Contains(Orecordset("Name").value.ToString()) Then
                                lstSelectedAllowPerm.Add(Orecordset("Name").value.ToString())
                            End If
                        End If
                        Orecordset.Movenext()
                    End While
                    If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(Orecordset, True)
                    Else
                        CloseRecordsetEx(Orecordset)
                    End If
                End If
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSelectedBasicPermissions")
        End Try
    End Sub


    ''' <summary>
    ''' Reads tblSelectedAdvancedPermissions the same way, appending each new Name to the given list
    ''' and skipping names it already holds.
    ''' </summary>
    Public Sub GetSelectedAdvancedPermissions(ByVal strTaskName As String, ByRef DctSelectedAllowPerm As List(Of String))
        Dim oConnection As Object = Nothing
        Dim Orecordset As Object = Nothing
        Dim blnOpencon As Boolean = False, Rst As Boolean = False, strPermissionType As String
        Try
            If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                oConnection = CreateObject("ADODB.Connection")
                blnOpencon = OpenConnection(oConnection, StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnOpencon = OpenDBConnectionEx(oConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnOpencon Then
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    Orecordset = CreateObject("ADODB.Recordset")
                    Rst = OpenRecordSet(Orecordset, "Select * from [tblSelectedAdvancedPermissions] where [TaskName]=" & Quotes(strTaskName), oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    Rst = NTFSAuditorCommon.mGlob.OpenRecordsetEx(oConnection, Orecordset, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSelectedAdvancedPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If

                If Rst Then
                    While (Not (Orecordset.Eof))
                        If Not IsDBNull(Orecordset("Type").value.ToString()) Then
                            strPermissionType = Orecordset("Type").value.ToString()
                            If Not DctSelectedAllowPerm.Contains(Orecordset("Name").value.ToString()) Then
                                DctSelectedAllowPerm.Add(Orecordset("Name").value.ToString())
                            End If
                        End If
                        Orecordset.Movenext()
                    End While
                    If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(Orecordset, True)
                    Else
                        CloseRecordsetEx(Orecordset)
                    End If
                End If
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSelectedAdvancedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Loads one report's settings from tblSearchReports into the ByRef arguments. Only the current
    ''' row after opening is read, so if several rows share the TaskName, the first one returned
    ''' supplies the values. Text flags map by exact match on "Y": Type sets blnIsAllUsers, and the
    ''' User, LocalGroup and GlobalGroup columns set the same-named Booleans. "Y" gives True, while
    ''' "y", "N" or an empty value give False.
    ''' </summary>
    Public Sub GetReportDetails(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef iInheritanceMode As Integer, ByRef UserProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True, Optional ByRef ReportType As String = "DACL", Optional ByRef IsBasic As String = Nothing)
        Dim oConnection As Object = Nothing, oRecordset As Object = Nothing, blnOpencon As Boolean = False, Rst As Boolean = False
        Dim strTemp As String = String.Empty
        Dim strUser As String = String.Empty
        Dim strLocalGroup As String = String.Empty
        Dim strGlobalGroup As String = String.Empty
        Try
            If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                oConnection = CreateObject("ADODB.Connection")
                blnOpencon = OpenConnection(oConnection, StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnOpencon = OpenDBConnectionEx(oConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnOpencon Then
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    Rst = OpenRecordSet(oRecordset, "Select * from [tblSearchReports] where [TaskName]=" & Quotes(ReportName), oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    Rst = NTFSAuditorCommon.mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If

                ' Outputs are assigned one at a time. If a field read fails, for example with no
                ' matching row or a non-numeric Inheritance Mode, the arguments already set keep
                ' their new values and the rest keep the caller's. The Catch then logs the error.
                If Rst Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        Description = oRecordset("Description").value.ToString
                        strTemp = oRecordset("Type").value.ToString
                        UserProfileName = oRecordset("UserProfile").value.ToString
                        ' CInt parses the text form, so "2" gives 2. An empty value from a NULL
                        ' column raises here, before blnIsAllUsers and the later fields are set.
                        iInheritanceMode = CInt(oRecordset("Inheritance Mode").value.ToString)
                        blnIsAllUsers = IIf(strTemp = "Y", True, False)
                        strUser = oRecordset("User").value.ToString
                        strLocalGroup = oRecordset("LocalGroup").value.ToString
                        strGlobalGroup = oRecordset("GlobalGroup").value.ToString
                        User = IIf(strUser = "Y", True, False)
                        LocalGroup = IIf(strLocalGroup = "Y", True, False)
                        GlobalGroup = IIf(strGlobalGroup = "Y", True, False)
                        ' ReportType and IsBasic come back as raw text with no mapping. A report
                        ' type of "SACL" is the value GetSavedShareFolderList tests for.
                        ReportType = oRecordset("ReportType").value.ToString
                        IsBasic = oRecordset("IsBasic").value.ToString
                    End If
                    If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(oRecordset, True)
                    Else
                        CloseRecordsetEx(oRecordset)
                    End If
                End If
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetReportDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the Folder Path of each tblSharedFoldersList row for strTaskName into lstItems. For
    ''' SACL reports it also adds a ShareFolderWrapper per row to ShareFolderwrapper.ShareWrapper.
    ''' That collection must already exist: if it is Nothing, the first SACL row raises and the
    ''' Catch logs it. Items are added to ShareWrapper without clearing it.
    ''' </summary>
    Public Sub GetSavedShareFolderList(ByVal strReportType As String, ByVal strTaskName As String, ByRef lstItems() As Object, ByRef ShareFolderwrapper As NTFSAuditorCommon.AuditInfoSelection)
        Dim oConnection As Object = Nothing, oRecordset As Object = Nothing, blnOpencon As Boolean = False, Rst As Boolean = False
        Dim lngRowCount As Object
        Dim objShareFolderWrapper As NTFSAuditorCommon.ShareFolderWrapper
        Try
            If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                oConnection = CreateObject("ADODB.Connection")
                blnOpencon = OpenConnection(oConnection, StartupHelpers.GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                blnOpencon = OpenDBConnectionEx(oConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If blnOpencon Then
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    oRecordset = CreateObject("ADODB.Recordset")
                    Rst = OpenRecordSet(oRecordset, "Select * from [tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else
                    Rst = NTFSAuditorCommon.mGlob.OpenRecordsetEx(oConnection, oRecordset, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If

                If Rst Then
                    If Err.Number = 0 Then
                        ' The counter restarts at zero on every call, so earlier contents of
                        ' lstItems are not extended. The first row resizes the array from scratch
                        ' to its new bound.
                        lngRowCount = 0
                        While (Not (oRecordset.Eof))
                            lngRowCount = lngRowCount + 1
                            ' ReDim Preserve sets the upper bound to the row count, one slot more
                            ' than filled. After two rows the array has upper bound 2, with paths
                            ' at 0 and 1 and Nothing at 2. With no rows the array is not resized
                            ' at all. An array passed in with more elements is cut down on the
                            ' first row.
                            ReDim Preserve lstItems(lngRowCount)
                            If Not IsDBNull(oRecordset("Folder Path").value.ToString) Then
                                lstItems(lngRowCount - 1) = oRecordset("Folder Path").value.ToString
                                ' The SACL check is an exact string comparison. For any other
                                ' report type, only lstItems is filled.
                                If strReportType = "SACL" Then
                                    objShareFolderWrapper = New NTFSAuditorCommon.ShareFolderWrapper
                                    objShareFolderWrapper.ShareName = oRecordset("Folder Path").value.ToString
                                    objShareFolderWrapper.ServerName = oRecordset("ServerName").value.ToString
                                    ' Folder Level is converted from its text with CLng. A NULL or
                                    ' non-numeric value raises, ends the loop, and leaves the rows
                                    ' read so far in both outputs.
                                    objShareFolderWrapper.ShareFolderLevel = CLng(oRecordset("Folder Level").value.ToString)
                                    objShareFolderWrapper.DomainName = oRecordset("DomainName").value.ToString
                                    ' Each SACL row creates a fresh wrapper object, so no wrapper
                                    ' instance is shared between rows.
                                    ShareFolderwrapper.ShareWrapper.Add(objShareFolderWrapper)
                                End If
                            End If
                            ' Advancing here keeps lngRowCount equal to the number of rows
                            ' visited, which the next ReDim relies on.
                            oRecordset.Movenext()
                        End While
                    End If
                    If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(oRecordset, True)
                    Else
                        CloseRecordsetEx(oRecordset)
                    End If
                End If
                If (NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB) Then
                    CloseConnection(oConnection)
                Else
                    CloseDBConnectionEx(oConnection)
                End If
            End If
        Catch ex As Exception
            ' The error is logged and swallowed. lstItems and ShareWrapper keep whatever partial
            ' results were gathered.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSavedShareFolderList")
        End Try
    End Sub
End Module
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
End Namespace
