' Reads and writes report metadata in either a Jet database file or a SQL Server database,
' choosing the path on each call from ADConnectionManager.BackEndDatabase. Filter and custom-view
' strings come from tables keyed by a DataHandler's resource, tab, domain and host. Report status
' is read from a status table, after any rows waiting in the error table have been shown in
' ErrorReportForm or silently deleted. Lower-level helpers open, close and empty late-bound ADO
' connections and recordsets for the Jet side, while the SQL side goes through the Ex helpers.
' Quotes builds the single-quoted literals that nearly all of the query strings are assembled
' from.
Imports NTFSAuditorManager
#Region "Imports"

Imports NTFSAuditorCommon

#End Region 'Imports

Namespace Global.App.SystemReport
Public Module DatabaseHelpers


#Region "Declarations"

#Region "enum"

    ''' <summary>
    ''' Values match the ADO CursorTypeEnum numbers, so they can be passed straight to a late-bound
    ''' Recordset.Open or CursorType property.
    ''' </summary>
    Enum AdoCursorType
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    ''' <summary>
    ''' Values match the ADO LockTypeEnum numbers, so adLockOptimistic (3) is what allows Update on
    ''' rows in UpdateSharesWithDomainInfo.
    ''' </summary>
    Enum AdoLockType
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    ''' <summary>
    ''' Values match the ADO CursorLocationEnum numbers used by OpenRecordSet's CurorLocation
    ''' argument.
    ''' </summary>
    Enum AdoCursorLocation
        adUseServer = 2
        adUseClient = 3
    End Enum

#End Region 'enum

#Region "DB Constants"

    ''' <summary>
    ''' Passed as the Options argument of Connection.Execute in the Zap helpers and
    ''' CreateSQLDatabase, telling ADO that the statement returns no rows to build.
    ''' </summary>
    Public Const adExecuteNoRecords As Int16 = 128
    Public Const adAsyncFetchNonBlocking As Int16 = 64
    Public Const adCmdText As Int16 = 1

#End Region 'DB Constants

#Region "AddNew"

    Public GStr_AppPath As String
    Public GStr_ResourceName As String
#End Region 'AddNew

#Region "Form Specific properties"
    ''' <summary>
    ''' Win32 call that stops a window from repainting; passing 0 lets painting resume.
    ''' </summary>
    Declare Function LockWindowUpdate Lib "user32" Alias "LockWindowUpdate" (ByVal hwndLock As Integer) As Integer

#End Region 'Form Specific properties
    Private Const ReservedConstant As Int16 = 90
#End Region 'Declarations

#Region "Constant"
    ''' <summary>
    ''' Source tag given to WriteToLog by several handlers here; other handlers pass the literal
    ''' "modGlob" or "Mglob" instead.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAudtor-Manager-modglob"
    Public Const DB_NAME_ENUMERATION_DATABASE As String = "ArkMain.lst"
#End Region

#Region "Functions"

#Region "GetFilter"
    ''' <summary>
    ''' Joins the Conditions text of every matching filter row, in Sno order and with no separator
    ''' added, so any And/Or joiners must already be stored in the rows. For example, rows "A=1" and
    ''' " And B=2" give "(A=1 And B=2)". No rows, or a failure before any row is read, gives an
    ''' empty string.
    ''' </summary>
    Public Function GetFilter(ByRef AObj_DataHandler As NTFSAuditorManager.DataHandler) As String
        ' Errors jump to PROC_ERR, which logs and resumes at PROC_EXIT, so the caller still gets
        ' whatever conditions were gathered before the failure, wrapped in parentheses.
        On Error GoTo PROC_ERR

        Dim StrQuery As String
        Dim BSuccess As Boolean
        Dim Obj_Connection As Object = Nothing
        Dim Obj_RecordSet As Object = Nothing
        Dim AStr_Condition As String
        BSuccess = False
        Dim BoolIsLast As Boolean = False
        Dim strInfoTempTable As String = String.Empty

        With AObj_DataHandler

            AStr_Condition = ""
            ' On Jet, ArkInfo.src under GStr_Path is opened and the table prefix stays empty,
            ' giving [tblFilter]. On SQL, the database named after this computer is opened and the
            ' prefix "Info" gives [InfotblFilter].
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Obj_Connection = CreateObject("ADODB.Connection")
                Obj_RecordSet = CreateObject("ADODB.Recordset")
                Obj_Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & .GStr_Path & "ArkInfo.src")
            Else
                OpenDBConnectionEx(Obj_Connection, "NTFSSecurityAuditor-" & NTFSAuditorManager.My.Computer.Name)
                strInfoTempTable = "Info"
            End If

            ' ADO State is 0 when closed, so this test is False and the method returns an empty
            ' filter without querying.
            If Obj_Connection.State Then
                StrQuery = "Select * from [" & strInfoTempTable & "tblFilter] Where " _
                            & "RLevel=" & Quotes(.GStr_Resource) & " And STab=" _
                            & Quotes(.GStr_Tab)
                ' Domain and host clauses are added only when those values are non-empty, so a
                ' blank domain or host matches rows for every domain or host.
                StrQuery = StrQuery & IIf(Len(.GStr_Domain) = 0, "", " And [Domain Name]=" & Quotes(.GStr_Domain))
                StrQuery = StrQuery & IIf(Len(.GStr_Host) = 0, "", " And [Host Name]=" & Quotes(.GStr_Host)) & " Order By Sno"

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Obj_RecordSet.Open(StrQuery, Obj_Connection, AdoCursorType.adOpenForwardOnly, AdoLockType.adLockReadOnly)
                Else
                    OpenRecordsetEx(Obj_Connection, Obj_RecordSet, StrQuery)
                End If

                If Obj_RecordSet.State Then
                    Do While Not Obj_RecordSet.EOF
                        AStr_Condition = AStr_Condition & Obj_RecordSet("Conditions").Value
                        ' The column label "[Capacity (MB)]" is rewritten to the plain column name
                        ' Capacity in the accumulated text, so the returned condition refers to
                        ' the column as Capacity.
                        If AStr_Condition.Contains("[Capacity (MB)]") Then
                            AStr_Condition = AStr_Condition.Replace("[Capacity (MB)]", "Capacity")
                        End If
                        Obj_RecordSet.MoveNext()
                    Loop
                    Obj_RecordSet.Close()
                End If
                Obj_Connection.Close()
            End If

            ' Clearing the references here means the close helpers at PROC_EXIT get Nothing on the
            ' normal path. After an error they still hold the objects and close them there.
            Obj_Connection = Nothing
            Obj_RecordSet = Nothing


        End With
PROC_EXIT:
        ' Len returns a non-zero number for any text and that converts to True. The parentheses
        ' let a caller append the filter to other clauses without mixing up operator precedence.
        If Len(AStr_Condition) Then
            AStr_Condition = "(" & AStr_Condition & ")"
        End If
        GetFilter = AStr_Condition

        ' Jet objects are closed with this module's helpers and SQL objects with the Ex helpers,
        ' matching how each was opened above.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Dim result As Boolean = True
            CloseRecordset(Obj_RecordSet, result)
            CloseConnection(Obj_Connection)
        Else
            CloseRecordsetEx(Obj_RecordSet)
            CloseDBConnectionEx(Obj_Connection)
        End If

        Exit Function
PROC_ERR:
        NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, "modGlob", "GetFilter")
        Resume PROC_EXIT
    End Function
#End Region 'Function Completed


#Region "GetCustom"
    ''' <summary>
    ''' Returns the SFields text of the first matching custom-view row, or an empty string when
    ''' there is no match or on error. There is no Order By, so when several rows match, the
    ''' database decides which one comes first.
    ''' </summary>
    Public Function GetCustom(ByRef AObj_DataHandler As NTFSAuditorManager.DataHandler) As String


        On Error GoTo PROC_ERR

        Dim StrQuery_CustomView As String
        Dim AStr_CustomView As String
        Dim Obj_Connection As Object = Nothing
        Dim Obj_RecordSet As Object = Nothing
        Dim strInfoTempTable As String = String.Empty

        With AObj_DataHandler

            AStr_CustomView = ""   ''Initialisation

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Obj_Connection = CreateObject("ADODB.Connection")
                Obj_RecordSet = CreateObject("ADODB.Recordset")
                Obj_Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & .GStr_Path & "ArkInfo.src")
            Else
                OpenDBConnectionEx(Obj_Connection, "NTFSSecurityAuditor-" & NTFSAuditorManager.My.Computer.Name)
                strInfoTempTable = "Info"
            End If


            If Obj_Connection.State Then

                ' Uses the same table prefix scheme as GetFilter: an empty prefix on Jet and
                ' "Info" on SQL.
                StrQuery_CustomView = "Select SFields from [" & strInfoTempTable & "tblCustomview]" & " Where RLevel=" & Quotes(.GStr_Resource) & " And STab=" & Quotes(.GStr_Tab)
                StrQuery_CustomView = StrQuery_CustomView & IIf(Len(.GStr_Domain) = 0, "", " And [Domain Name]=" & Quotes(.GStr_Domain))
                StrQuery_CustomView = StrQuery_CustomView & IIf(Len(.GStr_Host) = 0, "", " And [Host Name]=" & Quotes(.GStr_Host))

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Obj_RecordSet.Open(StrQuery_CustomView, Obj_Connection, AdoCursorType.adOpenForwardOnly, AdoLockType.adLockReadOnly)
                Else
                    OpenRecordsetEx(Obj_Connection, Obj_RecordSet, StrQuery_CustomView)
                End If


                If Obj_RecordSet.State Then
                    ' Only the first row is read, because a single custom view per resource, tab,
                    ' domain and host is taken as the result.
                    If Not Obj_RecordSet.EOF Then
                        AStr_CustomView = Obj_RecordSet("SFields").Value
                    End If
                    Obj_RecordSet.Close()
                End If
                Obj_Connection.Close()
            End If

            Obj_Connection = Nothing
            Obj_RecordSet = Nothing
        End With

PROC_EXIT:
        GetCustom = AStr_CustomView
        ' Cleanup is the same on both paths; on the normal path the references were already set to
        ' Nothing above.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Dim result As Boolean = True
            CloseRecordset(Obj_RecordSet, result)
        Else
            CloseRecordsetEx(Obj_RecordSet)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(Obj_Connection)
        Else
            CloseDBConnectionEx(Obj_Connection)
        End If
        Exit Function
PROC_ERR:
        NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, "modGlob", "GetCustom")

        Resume PROC_EXIT
    End Function
#End Region 'Function Completed

#Region "GetReportStatus"
    ''' <summary>
    ''' First checks the error table. If it holds rows, they are either shown in ErrorReportForm and
    ''' then deleted, or deleted silently, and the result becomes "Error". The status row is read
    ''' afterwards and overrides that result. For example, errors present plus status 'D' returns
    ''' "Done", with the errors already cleared. Astr_DbName is a file path on Jet and a database
    ''' name on SQL. A return value that is never assigned stays Nothing.
    ''' </summary>
    Public Function GetReportStatus(ByRef AStr_Key As String, ByVal StatusOf As String, ByVal Astr_DbName As String, ByVal ABShowMessage As Boolean, ByVal strResname As String, ByRef ReportGeneratedDate As String) As String

        On Error GoTo PROC_ERR
        Dim lngErrNo As Integer, strErrDesc As String

        Dim Obj_Connection As Object = Nothing
        Dim Obj_RecordSet As Object = Nothing
        Dim Ofrm_ViewError As ErrorReportForm

        'Shows The Error List, If Any
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Obj_Connection = CreateObject("ADODB.Connection")
            Obj_RecordSet = CreateObject("ADODB.Recordset")
            Obj_Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
        Else
            OpenDBConnectionEx(Obj_Connection, Astr_DbName)
        End If
        If Obj_Connection.State Then

            Dim StrSqlQuery As String
            StrSqlQuery = String.Empty
            ' SQL tables carry the strResname prefix; Jet uses the fixed table names tblerror and
            ' tblStatus.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StrSqlQuery = "Select * from [" & strResname & "tblerror] order by src"
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StrSqlQuery = "Select * from tblerror order by src"
            End If
            ' HasData opens its own second connection to the same database, separate from
            ' Obj_Connection.
            If HasData(StrSqlQuery, Astr_DbName) Then
                If ABShowMessage Then
                    Ofrm_ViewError = New ErrorReportForm
                    With Ofrm_ViewError
                        .mstr_DbName = Astr_DbName
                        .mstr_ErrorTableName = strResname & "tblError"
                        ' The dialog is modal, so the error rows are deleted only after the user
                        ' closes the form, which reads them from mstr_DbName and
                        ' mstr_ErrorTableName.
                        .ShowDialog()

                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            ' Jet deletes through this method's open connection; SQL goes through
                            ' ZapSQLTable, which opens and closes a connection of its own.
                            Obj_Connection.Execute("Delete from tblError")
                        Else
                            Call ZapSQLTable("[" & strResname & "tblError]", Astr_DbName)
                        End If
                        ' Spins until the connection reports State 1 (open) before the status
                        ' query below reuses it.
                        Do
                        Loop While (Obj_Connection.State <> 1)
                    End With
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call Zap("tblError", Astr_DbName)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        Call ZapSQLTable("[" & strResname & "tblError]", Astr_DbName)
                    End If
                End If
                GetReportStatus = "Error"
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' Src must equal the key. ReportName is filtered only when StatusOf is non-empty;
                ' otherwise the first row returned for the key decides the status.
                Obj_RecordSet.Open("Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes(AStr_Key) & IIf(StatusOf = "", "", " And ReportName=" & Quotes(StatusOf)), Obj_Connection, AdoCursorType.adOpenForwardOnly, AdoLockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                OpenRecordsetEx(Obj_Connection, Obj_RecordSet, "Select ReportStatus,ReportDate from [" & strResname & "tblStatus] Where Src=" & Quotes(AStr_Key) & IIf(StatusOf = "", "", " And ReportName=" & Quotes(StatusOf)))
            End If
            If Obj_RecordSet.State Then
                If Obj_RecordSet.EOF Then
                    GetReportStatus = "NotCollected"
                    ReportGeneratedDate = "Not Collected"
                Else
                    ' Only 'C' and 'D' are mapped. Any other code leaves the return value as set
                    ' earlier, either "Error" or unassigned, and leaves ReportGeneratedDate
                    ' untouched.
                    If Obj_RecordSet("ReportStatus").Value = "C" Then
                        GetReportStatus = "Canceled"
                        ReportGeneratedDate = Obj_RecordSet("ReportDate").Value
                    ElseIf Obj_RecordSet("ReportStatus").Value = "D" Then
                        GetReportStatus = "Done"
                        ReportGeneratedDate = Obj_RecordSet("ReportDate").Value
                    End If
                End If
            End If
        End If
PROC_EXIT:
        ' Leaves the wait cursor set for the caller on both the normal and the error path.
        Cursor.Current = Cursors.WaitCursor
        ' Close is called only when State is non-zero, because calling Close on an already-closed
        ' ADO object raises an error.
        If Obj_RecordSet IsNot Nothing Then
            If (Obj_RecordSet.State) Then
                Obj_RecordSet.Close()
            End If
        End If
        If Obj_Connection IsNot Nothing Then
            If (Obj_Connection.State) Then
                Obj_Connection.Close()
            End If
        End If

        Obj_Connection = Nothing
        Obj_RecordSet = Nothing
        Ofrm_ViewError = Nothing

        Exit Function
' Every error is logged once. Any error number other than -2147467259 is also shown in a message
' box and logged a second time. Either way the result is forced to "Error" before cleanup.
PROC_ERR:
        lngErrNo = Err.Number
        strErrDesc = Err.Description
        NTFSAuditorCommon.WriteToLog(lngErrNo, strErrDesc, "modGlob", "GetReportStatus")

        If lngErrNo <> -2147467259 Then
            MsgBox(strErrDesc, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            NTFSAuditorCommon.WriteToLog(lngErrNo, strErrDesc, "modGlob", "GetReportStatus")
        End If
        GetReportStatus = "Error"
        Resume PROC_EXIT

    End Function
#End Region 'Function Completed


#Region "GetReportStatusWithTableName"
    ''' <summary>
    ''' Follows the same flow as GetReportStatus, but the caller supplies the full SQL error and
    ''' status table names instead of a prefix, while Jet still uses tblerror and tblStatus.
    ''' Try/Catch replaces the On Error handler, so any exception returns "Error" with no message
    ''' box. The result starts as an empty string, so an unmapped status code returns "" rather than
    ''' Nothing.
    ''' </summary>
    Public Function GetReportStatusWithTableName(ByRef AStr_Key As String, ByVal StatusOf As String, ByVal Astr_DbName As String, ByVal ABShowMessage As Boolean, ByVal strErrorTableName As String, ByVal strStatusTableName As String, ByRef ReportGeneratedDate As String) As String

        Dim lngErrNo As Integer = 0, strErrDesc As String = String.Empty

        Dim Obj_Connection As Object = Nothing
        Dim Obj_RecordSet As Object = Nothing

        Dim StrSqlQuery As String = String.Empty
        Dim lngListCount As Short = 0
        Dim ObjfrmViewError As ErrorReportForm
        GetReportStatusWithTableName = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Obj_Connection = CreateObject("ADODB.Connection")
                Obj_RecordSet = CreateObject("ADODB.Recordset")
                Obj_Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
            Else
                OpenDBConnectionEx(Obj_Connection, Astr_DbName)
            End If
            ' When the connection is not open, nothing is queried and the empty-string result is
            ' returned.
            If Obj_Connection.State Then
                Dim StrSqlQuery_Error As String
                StrSqlQuery_Error = String.Empty
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    StrSqlQuery_Error = "Select * from [" & strErrorTableName & "] order by src"
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    StrSqlQuery_Error = "Select * from tblerror order by src"
                End If
                If HasData(StrSqlQuery_Error, Astr_DbName) Then
                    'Shows The Error List, If Any
                    If ABShowMessage Then
                        ObjfrmViewError = New ErrorReportForm
                        With ObjfrmViewError
                            .mstr_DbName = Astr_DbName
                            .mstr_ErrorTableName = strErrorTableName
                            .ShowDialog()

                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                Obj_Connection.Execute("Delete from tblError")
                            Else
                                Call ZapSQLTable("[" & strErrorTableName & "]", Astr_DbName)
                            End If
                            ' Same busy-wait on State 1 as in GetReportStatus before the status
                            ' recordset is opened on this connection.
                            Do
                            Loop While (Obj_Connection.State <> 1)
                        End With
                    Else
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            Call Zap("tblError", Astr_DbName)
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            Call ZapSQLTable("[" & strErrorTableName & "]", Astr_DbName)
                        End If
                    End If
                    GetReportStatusWithTableName = "Error"
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    Obj_RecordSet.Open("Select ReportStatus,ReportDate from tblStatus Where Src=" & Quotes(AStr_Key) & IIf(StatusOf = "", "", " And ReportName=" & Quotes(StatusOf)), Obj_Connection, AdoCursorType.adOpenForwardOnly, AdoLockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    OpenRecordsetEx(Obj_Connection, Obj_RecordSet, "Select ReportStatus,ReportDate from [" & strStatusTableName & "]" & " Where Src=" & Quotes(AStr_Key) & IIf(StatusOf = "", "", " And ReportName=" & Quotes(StatusOf)))
                End If
                If Obj_RecordSet.State Then
                    If Obj_RecordSet.EOF Then
                        GetReportStatusWithTableName = "NotCollected"
                        ReportGeneratedDate = "Not Collected"
                    Else
                        If Obj_RecordSet("ReportStatus").Value = "C" Then
                            GetReportStatusWithTableName = "Canceled"
                            ReportGeneratedDate = Obj_RecordSet("ReportDate").Value
                        ElseIf Obj_RecordSet("ReportStatus").Value = "D" Then
                            GetReportStatusWithTableName = "Done"
                            ReportGeneratedDate = Obj_RecordSet("ReportDate").Value
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Visual Basic fills the Err object from a caught exception, so Err.Number and
            ' Err.Description describe ex for the log.
            lngErrNo = Err.Number
            strErrDesc = Err.Description
            NTFSAuditorCommon.WriteToLog(lngErrNo, strErrDesc, "modGlob", "GetReportStatusWithTableName")
            GetReportStatusWithTableName = "Error"
        Finally
            ' The Finally block runs on both success and failure, so the connection and recordset
            ' are closed whenever they were left open.
            Cursor.Current = Cursors.WaitCursor
            If Obj_RecordSet IsNot Nothing Then
                If (Obj_RecordSet.State) Then
                    Obj_RecordSet.Close()
                End If
            End If
            If Obj_Connection IsNot Nothing Then
                If (Obj_Connection.State) Then
                    Obj_Connection.Close()
                End If
            End If

            Obj_Connection = Nothing
            Obj_RecordSet = Nothing
            ObjfrmViewError = Nothing
        End Try
        Return GetReportStatusWithTableName

    End Function
#End Region 'Function Completed

#Region "GetBuiltinReportsStatus"
    ''' <summary>
    ''' Returns its result through the ByRef strStatus: the ReportStatus code of the row matching
    ''' both report name and folder path, or an empty string when there is no match or on failure.
    ''' On SQL, the table name is TimeStampName followed by tblStatus.
    ''' </summary>
    Public Sub GetBuiltinReportStatus(ByRef strFolderPath As String, ByRef strReportID As String, ByRef strReportDBName As String, ByRef strStatus As String, ByVal TimeStampName As String)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strQuery As String

        Try
            strStatus = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strQuery = "Select [ReportStatus] from tblStatus where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)
                objConnection = CreateObject("ADODB.Connection")
                objRecordset = CreateObject("ADODB.Recordset")
                If OpenConnection(objConnection, strReportDBName) Then
                    ' A forward-only cursor is enough because only the first row is read; the lock
                    ' type does not matter because nothing is written.
                    If OpenRecordSet(objRecordset, strQuery, objConnection, AdoCursorType.adOpenForwardOnly, AdoLockType.adLockBatchOptimistic) Then
                        If Not objRecordset.Eof Then
                            strStatus = objRecordset("ReportStatus").value
                        End If
                    End If
                    ' CloseRecordset and CloseConnection set the ByRef variables to Nothing, so
                    ' the IsNot Nothing checks in Finally skip objects that were already released.
                    CloseRecordset(objRecordset)
                End If
                CloseConnection(objConnection)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strQuery = "Select [ReportStatus] from [" & TimeStampName & _
                "tblStatus] where [ReportName]=" & Quotes(strReportID) & _
                " and [Folder Path]=" & Quotes(strFolderPath)
                ' Connections and recordsets here come from the NTFSAuditorCommon Ex helpers, and
                ' the recordset is read only if both opens succeed.
                If NTFSAuditorCommon.OpenDBConnectionEx(objConnection, strReportDBName) Then
                    If NTFSAuditorCommon.OpenRecordsetEx(objConnection, objRecordset, strQuery) Then
                        If Not objRecordset.Eof Then
                            strStatus = objRecordset("ReportStatus").value
                        End If
                    End If
                    NTFSAuditorCommon.CloseRecordsetEx(objRecordset)
                End If
                NTFSAuditorCommon.CloseDBConnectionEx(objConnection)
            End If

        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportStatus")
        Finally

            ' Cleans up only what is still referenced, which after an exception can be a
            ' half-opened connection or recordset.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If objRecordset IsNot Nothing Then
                    CloseRecordset(objRecordset)
                End If
                If objConnection IsNot Nothing Then
                    CloseConnection(objConnection)
                End If
            Else
                If objRecordset IsNot Nothing Then
                    NTFSAuditorCommon.CloseRecordsetEx(objRecordset)
                End If
                If objConnection IsNot Nothing Then
                    NTFSAuditorCommon.CloseDBConnectionEx(objConnection)
                End If
            End If
        End Try

    End Sub
#End Region 'Function Completed


#Region "Zap"
    ''' <summary>
    ''' Deletes every row of a table in a Jet file, or only the rows matching astrCondition, which
    ''' is inserted verbatim after Where. Returns True only when the delete completed. On any error
    ''' it returns False, after the handler has closed the connection.
    ''' </summary>
    Public Function Zap(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        On Error GoTo PROC_ERR
        Dim Obj_Connection As Object

        Obj_Connection = CreateObject("ADODB.Connection")
        Obj_Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
        ' adExecuteNoRecords tells ADO that the Delete returns no rows.
        Obj_Connection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
        Obj_Connection.Close()
        Obj_Connection = Nothing

        Zap = True

PROC_EXIT:
        Exit Function
PROC_ERR:
        'Ignore
        NTFSAuditorCommon.CloseConnection(Obj_Connection)
        Resume PROC_EXIT
    End Function
#End Region 'Function Completed

#Region "CreateMDB"
    ''' <summary>
    ''' Creates a new, empty Jet database file at AStr_Path through ADOX Catalog.Create. Returns
    ''' False on any error.
    ''' </summary>
    Public Function CreateMDB(ByRef AStr_Path As String) As Boolean
        On Error GoTo PROC_ERR

        Dim Obj_AdoxCat As Object

        CreateMDB = True
        Obj_AdoxCat = CreateObject("ADOX.Catalog")
        Obj_AdoxCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_Path)
        Obj_AdoxCat = Nothing

PROC_EXIT:
        Exit Function
PROC_ERR:
        CreateMDB = False
        Resume PROC_EXIT
    End Function
#End Region 'Function Completed

#Region "has Data"
    'Make Database Connection and Query Execution with single function,To make code generic
    'Returns boolean of the datasetRow Value.returns false if No row or datarow loading problem is there.
    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean

        ' HasData stays False unless the query actually ran, so a failed connection, a failed
        ' query or an empty result all look the same to callers.
        Dim BObj_Connection As Object = Nothing
        Dim BObj_RecordSet As Object = Nothing

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                BObj_Connection = CreateObject("ADODB.Connection")
                BObj_RecordSet = CreateObject("ADODB.Recordset")

                BObj_Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullName)
                If BObj_Connection.State Then
                    BObj_RecordSet.Open(AStr_Query, BObj_Connection, AdoCursorType.adOpenForwardOnly, AdoLockType.adLockReadOnly)
                    If BObj_RecordSet.State Then
                        ' EOF is False right after opening only when at least one row came back.
                        HasData = Not (BObj_RecordSet.EOF)
                        BObj_RecordSet.Close()
                    End If
                    BObj_Connection.Close()
                End If
                ' The close helpers run after the explicit Close calls. CloseRecordset and
                ' CloseConnection skip Close when State is not 1 and then release the references.
                Dim isResult As Boolean = True
                CloseRecordset(BObj_RecordSet, isResult)
                CloseConnection(BObj_Connection)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(BObj_Connection, AStr_DbFullName) Then
                    If OpenRecordsetEx(BObj_Connection, BObj_RecordSet, AStr_Query) Then
                        If BObj_RecordSet.State Then
                            HasData = Not (BObj_RecordSet.EOF)
                            CloseRecordsetEx(BObj_RecordSet)
                        End If
                    End If
                    CloseDBConnectionEx(BObj_Connection)
                End If

            End If
        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "HasData")
        Finally
            ' The SQL path closes through the Ex helpers again in Finally, which covers a
            ' connection or recordset left open by an exception. On Jet, only the references are
            ' dropped here.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                BObj_Connection = Nothing
                BObj_RecordSet = Nothing
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(BObj_RecordSet)
                CloseDBConnectionEx(BObj_Connection)
            End If

        End Try
    End Function
#End Region 'Function Completed

#Region "Quotes"
    ''' <summary>
    ''' Wraps a value in single quotes and doubles any embedded apostrophe, so O'Brien becomes
    ''' 'O''Brien' inside the SQL text.
    ''' </summary>
    Public Function Quotes(ByVal Data As Object) As String
        Quotes = "'" & Replace(Data, "'", "''") & "'"
    End Function
#End Region 'Function Completed

#Region "DoubleQuotes"
    ''' <summary>
    ''' Same as Quotes but with double quotes: a"b becomes "a""b".
    ''' </summary>
    Public Function DoubleQuotes(ByVal Data As Object) As String
        DoubleQuotes = Chr(34) & Replace(Data, Chr(34), Chr(34) & Chr(34)) & Chr(34)
    End Function
#End Region 'Function Completed

#Region "Nvl"
    ''' <summary>
    ''' Replaces DBNull with the default. Nothing is not DBNull, so it is returned unchanged.
    ''' </summary>
    Public Function Nvl(ByRef AData As Object, ByRef AStr_Default As String) As Object

        If IsDBNull(AData) Then
            Nvl = AStr_Default
        Else
            Nvl = AData
        End If

    End Function
#End Region 'Function Completed

#Region "GetModulePath"
    ''' <summary>
    ''' Joins the application's startup folder and a file name, adding a backslash only when the
    ''' folder does not already end in one. For example, C:\App and x.mdb give C:\App\x.mdb. With
    ''' IncludeBackSlash False the two are simply concatenated, so the name must bring its own
    ''' separator.
    ''' </summary>
    Public Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String

        If IncludeBackSlash Then
            ProgramFilePath = Application.StartupPath & IIf(Right(Application.StartupPath, 1) = "\", "", "\") & AStr_FileName
        Else
            ProgramFilePath = Application.StartupPath & AStr_FileName
        End If

    End Function
#End Region 'Function Completed

#End Region 'Functions

#Region "DB Functions"

#Region "OpenConnection"
    ''' <summary>
    ''' Creates an ADODB.Connection when the caller passes Nothing, sets the Jet provider, and opens
    ''' strDatabaseName as a file path. Returns True once Open succeeds. On error it logs, returns
    ''' False and sets the caller's variable to Nothing through the result flag.
    ''' </summary>
    Public Function OpenConnection(ByRef objConnection As Object, _
        ByVal strDatabaseName As String) As Boolean
        On Error GoTo PROC_ERR

        Dim result As Boolean = False
        OpenConnection = False
        If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
        End If
        If Not objConnection Is Nothing Then
            With objConnection
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With
            OpenConnection = True
        End If

PROC_EXIT:
        ' result is True only when the error handler ran, so a failed open never hands back a
        ' half-opened object.
        If result Then
            If objConnection IsNot Nothing Then
                objConnection = Nothing
            End If
        End If
        Exit Function

PROC_ERR:
        OpenConnection = False
        result = True
        NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, "modGlob", "OpenConnection")
        Resume PROC_EXIT

    End Function
#End Region 'Function Completed

#Region "OpenRecordset"
    ''' <summary>
    ''' Starts from True and switches to False only in the error handler. The defaults are a
    ''' server-side dynamic cursor with pessimistic locking, which callers here override for reads.
    ''' </summary>
    Public Function OpenRecordSet(ByRef objRecordset As Object, _
        ByVal strQuery As String, ByVal objConnection As Object, _
        Optional ByVal CursorType As AdoCursorType = AdoCursorType.adOpenDynamic, _
        Optional ByVal LockType As AdoLockType = AdoLockType.adLockPessimistic, _
        Optional ByVal CurorLocation As AdoCursorLocation = AdoCursorLocation.adUseServer) As Boolean
        On Error GoTo PROC_ERR

        Dim result As Boolean = False

        OpenRecordSet = True
        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If
        If Not objRecordset Is Nothing Then
            With objRecordset
                .LockType = LockType
                .CursorType = CursorType
                .CursorLocation = CurorLocation
                ' ActiveConnection is set before Open, so the query runs on the caller's
                ' connection, and closing that connection later affects this recordset too.
                .ActiveConnection = objConnection
                .Open(strQuery)
            End With
        End If

PROC_EXIT:
        ' As in OpenConnection, the caller's reference is cleared only after a failure.
        If result Then
            If objRecordset IsNot Nothing Then
                objRecordset = Nothing
            End If
        End If
        Exit Function
PROC_ERR:
        OpenRecordSet = False
        result = True
        NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenRecordset")
        Resume PROC_EXIT

    End Function
#End Region 'Function Completed

#Region "Close Connection"
    ''' <summary>
    ''' Closes only when State is 1 (open), then clears the caller's ByRef reference. Errors are
    ''' logged, and Resume Next continues, so the reference is still cleared after a failed Close.
    ''' </summary>
    Public Sub CloseConnection(ByRef objConnection As Object)
        On Error GoTo ErrorTrap

        If objConnection Is Nothing Then
            Exit Sub
        End If
        If objConnection.State = 1 Then
            objConnection.Close()
        End If
        objConnection = Nothing
        Exit Sub

ErrorTrap:
        NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, "modGlob", "CloseConnection")
        Resume Next
    End Sub
#End Region 'Function Completed

#Region "CloseRecordset"
    ''' <summary>
    ''' Closes an open recordset and, unless blnSetNothing is False, clears the caller's reference.
    ''' A Nothing recordset returns at once. Errors are logged and execution resumes at the next
    ''' line.
    ''' </summary>
    Public Sub CloseRecordset(ByRef objRecordset As Object, _
        Optional ByRef blnSetNothing As Boolean = True)

        On Error GoTo ErrorTrap
        If objRecordset Is Nothing Then
            Exit Sub
        End If
        If objRecordset.State = 1 Then
            objRecordset.Close()
            If Err.Number Then
                objRecordset.CancelUpdate()
            End If
            ' A second State check closes the recordset if it is still open after the first
            ' attempt.
            If objRecordset.State = 1 Then
                objRecordset.Close()
            End If
        End If
        If blnSetNothing Then
            objRecordset = Nothing
        End If
        Exit Sub

ErrorTrap:
        NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, "modGlob", "CloseRecordset")
        Resume Next

    End Sub
#End Region 'Function Completed

#Region "Function for blank variables"
    ''' <summary>
    ''' True for empty or whitespace-only text. Trim turns Nothing into an empty string, so Nothing
    ''' also gives True.
    ''' </summary>
    Public Function ISEmpty(ByVal strName As String) As Boolean

        If Trim(strName) = "" Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If

    End Function
#End Region 'Function Completed

#Region "Function for Updatye Shares"
    ''' <summary>
    ''' Sets DomainName on each share row whose ServerName equals "\\" plus servername, writing each
    ''' row with Update as it goes. For example, servername "FS01" updates rows stored as \\FS01. On
    ''' SQL, the table is strResName followed by tblShares.
    ''' </summary>
    Public Function UpdateSharesWithDomainInfo(ByVal servername As String, ByVal CollectionKey As String, ByVal dbname As String, ByVal domainname As String, ByVal strResName As String) As Boolean
        Try

            '''Variable Declaration''''
            Dim objconnection As Object
            Dim objRecordset As Object
            Dim strsql As String

            objconnection = Nothing
            objRecordset = Nothing

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objconnection = CreateObject("ADODB.Connection")
                objRecordset = CreateObject("ADODB.Recordset")
                If OpenConnection(objconnection, dbname) Then
                    strsql = "Select * from [tblShares] where [ServerName]=" & Quotes("\\" & servername)
                    ' An optimistic lock is needed so that Update can write through this
                    ' forward-only cursor.
                    If OpenRecordSet(objRecordset, strsql, objconnection, AdoCursorType.adOpenForwardOnly, AdoLockType.adLockOptimistic) Then
                        Do While Not objRecordset.eof
                            objRecordset("DomainName") = domainname
                            objRecordset.Update()
                            objRecordset.MoveNext()
                        Loop

                    End If
                    CloseRecordset(objRecordset)
                End If
                CloseConnection(objconnection)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                NTFSAuditorCommon.OpenDBConnectionEx(objconnection, dbname)
                Dim strsqlQuery As String = "Select * from [" & strResName & "tblShares] where [ServerName]=" & Quotes("\\" & servername)
                NTFSAuditorCommon.OpenRecordsetEx(objconnection, objRecordset, strsqlQuery)
                ' The loop writes row by row, so any rows already updated before an exception stay
                ' changed; the Catch block only logs.
                Do While Not objRecordset.eof
                    objRecordset("DomainName") = domainname
                    objRecordset.Update()
                    objRecordset.MoveNext()
                Loop
                NTFSAuditorCommon.CloseRecordsetEx(objRecordset)
                NTFSAuditorCommon.CloseDBConnectionEx(objconnection)
            End If
        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, "Mglob", "UpdateSharesWithDomainInfo")

        End Try

    End Function
#End Region 'Function Completed


#Region "Function to check for the existence of SQL DB"
    ''' <summary>
    ''' Counts the rows in sys.databases with that name on master and returns True when the count is
    ''' above zero. Returns False when the backend is not SQL, when master cannot be opened, or on
    ''' any error.
    ''' </summary>
    Public Function CheckSQLExistence(ByVal SQLDBName As String) As Boolean
        Dim Scon As New SqlClient.SqlConnection
        Dim BoolFlag As Boolean = False
        Dim Strquery As String = String.Empty
        Dim sCmd As Object = Nothing
        Dim count As Integer = 0
        Dim Strdb As String = String.Empty
        Dim Strlogpath As String = String.Empty
        CheckSQLExistence = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Strquery = "Select count(*) from sys.databases where name= " & Quotes(SQLDBName)
                If NTFSAuditorCommon.OpenSQLConnection(Scon, "Master") Then
                    sCmd = New SqlClient.SqlCommand(Strquery, Scon)
                    count = sCmd.ExecuteScalar()
                    If count > 0 Then
                        CheckSQLExistence = True
                    Else
                        CheckSQLExistence = False
                    End If

                End If
            End If
        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLExistence")
            ' The connection is closed in Catch and again in Finally, so it is released whether or
            ' not the query failed.
            NTFSAuditorCommon.CloseSQLConnection(Scon, False)
        Finally
            NTFSAuditorCommon.CloseSQLConnection(Scon, False)
            Scon = Nothing
            sCmd = Nothing
        End Try
    End Function
#End Region 'Function to check for the existence of SQL DB

#Region "Functions Creating SQL DB Tables"
    ''' <summary>
    ''' Runs CREATE DATABASE on master. Any ] in the name is doubled inside the brackets, so a]b
    ''' becomes [a]]b]. Returns True once Execute returns, and False on a non-SQL backend or on
    ''' error.
    ''' </summary>
    Public Function CreateSQLDatabase(ByVal SQLDBName As String) As Boolean
        Dim Obj_Connection As Object = Nothing
        Dim Strquery As String
        CreateSQLDatabase = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If NTFSAuditorCommon.OpenDBConnectionEx(Obj_Connection, "Master") Then
                    Strquery = "Create database [" & Replace(SQLDBName, "]", "]]") & "]"
                    Obj_Connection.Execute(Strquery, , adExecuteNoRecords)
                    CreateSQLDatabase = True
                End If
                NTFSAuditorCommon.CloseDBConnectionEx(Obj_Connection)
            End If
        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateSQLDatabase")
        Finally
            NTFSAuditorCommon.CloseDBConnectionEx(Obj_Connection)
            Obj_Connection = Nothing
        End Try
    End Function
#End Region

#Region "Zap SQL DB Tables"
    ''' <summary>
    ''' Runs Delete on a new connection to Astr_DbName. The table name is inserted as given, so
    ''' callers pass it already bracketed, as GetReportStatus does. Returns True only when the
    ''' delete ran.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        Dim Obj_RecordSet As Object = Nothing
        Dim Obj_Connection As Object = Nothing
        Dim StrSQLquery As String = String.Empty
        Dim BFlag As Boolean
        Try
            If NTFSAuditorCommon.OpenDBConnectionEx(Obj_Connection, Astr_DbName) Then
                Obj_Connection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                BFlag = True
                NTFSAuditorCommon.CloseDBConnectionEx(Obj_Connection)
            End If
        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ZapSQLTable")
            NTFSAuditorCommon.CloseDBConnectionEx(Obj_Connection)
        End Try

        Return BFlag

    End Function
#End Region

#Region "Zap SQL DB Tables WithConnection"
    ''' <summary>
    ''' Deletes through a connection the caller already holds and leaves it open. State is compared
    ''' with ConnectionState.Open, whose value 1 matches the ADO open state, so a closed connection
    ''' returns False without executing.
    ''' </summary>
    Public Function ZapSQLTableWithConnection(ByVal objConnection As Object, ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        Dim StrSQLquery As String = String.Empty
        Dim BFlag As Boolean
        Try
            If objConnection.State = System.Data.ConnectionState.Open Then
                objConnection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                BFlag = True
            End If
        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ZapSQLTableWithConnection")
        End Try

        Return BFlag

    End Function
#End Region

#Region "Function for Validate DB Inputs"
    ''' <summary>
    ''' Runs strQuery on a connection opened with an empty database name and copies each row's "Host
    ''' Name" into VarServerlist.
    ''' </summary>
    Public Function GetServerList(ByVal strDataBaseName As String, ByVal strQuery As String, ByRef VarServerlist As Object()) As Boolean
        Try

            Dim dvReader As SqlClient.SqlDataReader
            Dim sCon As New SqlClient.SqlConnection
            Dim sCmd As SqlClient.SqlCommand
            Dim lngListCount As Integer = 0

            NTFSAuditorCommon.OpenSQLConnection(sCon, String.Empty)
            sCmd = New SqlClient.SqlCommand(strQuery, sCon)
            dvReader = sCmd.ExecuteReader

            If dvReader.HasRows Then
                Do While dvReader.Read()

                    lngListCount += 1
                    ' The array is resized to the row count, not the row count minus one, so it
                    ' always holds one extra empty slot. After two rows it has indices 0 to 2, and
                    ' index 2 is Nothing.
                    ReDim Preserve VarServerlist(lngListCount)
                    VarServerlist(lngListCount - 1) = dvReader.Item("Host Name").ToString()
                Loop
            End If
        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerList")
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Requires a server name. A user name and password are required only when IsWindows is False.
    ''' For example, Windows authentication with a blank user still gives True.
    ''' </summary>
    Public Function IsValidDBInputs(ByVal Servername As String, ByVal IsWindows As Boolean, ByVal Username As String, ByVal password As String)
        Dim BFlag As Boolean = False
        Try
            If String.IsNullOrEmpty(Servername) Then
                Return BFlag
            End If

            If Not IsWindows Then
                If String.IsNullOrEmpty(Username) Then
                    Return BFlag
                End If
                If String.IsNullOrEmpty(password) Then
                    Return BFlag
                End If
            End If
            BFlag = True
        Catch ex As Exception
            NTFSAuditorCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidDBInputs")
        End Try
        Return BFlag
    End Function

#End Region

End Module
End Namespace
