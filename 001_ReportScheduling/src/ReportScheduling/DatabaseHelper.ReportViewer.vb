' Loads domain lists for the active back end, either an Access MDB file or SQL Server, and for the
' active server enumeration mode, and turns query results into reports through the Pelvera report
' viewer. ADConnectionManager.BackEndDatabase and EnumerationMode are read on every call and
' together pick table names, connection types and query text. Both report routines take a
' late-bound form that must expose ReportHeaderName and Handle, and they freeze the form's
' painting while the report loads. They open a connection, run the query, optionally rename result
' columns from a tab-separated caption string, then either show the report or show its export
' dialog.
Namespace ReportScheduling
Partial Module DatabaseHelper
''' <summary>
''' Passed as the third constructor argument to every Pelvera.ReportViewer.Manager.Main created
''' below.
''' </summary>
Public Const NTFS_AUDITOR As String = "NTFSSecurityAuditor"
''' <summary>
''' Matched as a Select Case label in CreateObjectForARKManager, so passing "Resource" yields a
''' NTFSAuditorManager.Resource.
''' </summary>
Public Const RES_DB As String = "Resource"

#Region "Common"
    ''' <summary>
    ''' Returns True only when the domain table was found empty and enumeration was started. It
    ''' returns False for a blank path, when the domain data already exists, or when an error is
    ''' logged. A refresh request first empties the domain and server tables, so the emptiness check
    ''' that follows always triggers a new enumeration.
    ''' </summary>
    Public Function GetDomainList(ByVal strDatabasePathName As String, ByVal blnRefreshList As Boolean) As Boolean
        On Error GoTo ErrHandler

        Const ProcName As String = "GetDomainList"
        Dim strQuery As String = String.Empty
        GetDomainList = False
        Dim objSQLConn As Object
        objSQLConn = Nothing
        Dim rsSQLConnct As Object
        rsSQLConnct = Nothing
        Dim isDomainListRefreshForSql As Object

        ' A null, empty or whitespace-only path skips all work and the function returns False.
        If Not ISEmpty(strDatabasePathName) Then
            If blnRefreshList Then
                'Modified Domain Name enumeration based on enumeration mode
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                        ' In browser-service mode, tblDomains and tblServers are emptied;
                        ' otherwise the AD tables are. The SQL branch below clears the same tables
                        ' under a MainDB prefix with ZapSQLTable.
                        Zap("tblDomains", strDatabasePathName, "")
                        Zap("tblServers", strDatabasePathName, "")
                    Else
                        Zap("tblADDomains", strDatabasePathName, "")
                        Zap("tblADServers", strDatabasePathName, "")
                    End If
                Else
                    If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                        ZapSQLTable("[MainDBtblDomains]", strDatabasePathName, "")
                        ZapSQLTable("[MainDBtblServers]", strDatabasePathName, "")
                    Else
                        ZapSQLTable("[MainDBtblADDomains]", strDatabasePathName, "")
                        ZapSQLTable("[MainDBtblADServers]", strDatabasePathName, "")
                    End If
                End If
            End If

            ' If BackEndDatabase is neither MDB nor SQL, strQuery stays String.Empty and that
            ' empty text is what HasData receives.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                    strQuery = NTFS_MDB_DOMAIN_QUERY
                Else
                    strQuery = "Select * from [tblADDomains]"
                End If
            ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                    strQuery = "Select * from [MainDBtblDomains]"
                Else
                    strQuery = "Select * from [MainDBtblADDomains]"
                End If
            End If

            ' Enumeration runs only when the query returns no rows, so existing data without a
            ' refresh leaves the tables untouched and returns False.
            If Not HasData(strQuery, strDatabasePathName) Then
                ' The late-bound COM helper is told where to log, whether the target is an MDB,
                ' and, for SQL in browser mode, which open recordset to write through.
                isDomainListRefreshForSql = CreateObject("NTFSSecurityAuditorSupport.ARKInfo")
                isDomainListRefreshForSql.ErrorLogFileName = NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    isDomainListRefreshForSql.IsMDB = True
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    isDomainListRefreshForSql.IsMDB = False
                    If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                        ' The condition 1=2 matches no rows, so this opens an empty recordset that
                        ' still carries the MainDBtblDomains schema for the helper to add rows to.
                        ' If it cannot be opened, the function returns False without enumerating.
                        If Not GetSQLRecordSet(objSQLConn, rsSQLConnct, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then
                            Exit Function
                        End If
                        isDomainListRefreshForSql.rsSQLConnct = rsSQLConnct
                    End If
                End If
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                    isDomainListRefreshForSql.GetDomainList(strDatabasePathName)
                Else
                    ' AD mode does not use the COM helper's enumeration;
                    ' ShowStatusForDomainEnumeration is called instead.
                    NTFSAuditorCommon.ADConnectionManager.ShowStatusForDomainEnumeration()
                End If
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                        ' These close calls are repeated in ExitHandler on the normal path, so the
                        ' Ex helpers are reached twice for SQL in browser mode.
                        CloseRecordsetEx(rsSQLConnct)
                        CloseDBConnectionEx(objSQLConn)
                    End If
                End If
                GetDomainList = True
            End If
        End If

' Reached by falling through after the main block or by Resume from ErrHandler, so cleanup runs on
' both paths.
ExitHandler:

        CloseRecordsetEx(rsSQLConnct)
        CloseDBConnectionEx(objSQLConn)
        isDomainListRefreshForSql = Nothing
        Exit Function

ErrHandler:
        ' The error is logged and control resumes at cleanup, leaving the return value as set
        ' before the failure.
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", ProcName)
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Takes the text between the second character and the next backslash. For example,
    ''' "\\SRV01\share" gives InStr(3, ...) = 8, and Mid(s, 3, 5) returns "SRV01". The leading two
    ''' characters are not checked. With no further backslash, such as "\\SRV01", the result is
    ''' False and strComputerName is left unchanged.
    ''' </summary>
    Public Function GetComputerNameFromUncPath(ByVal strUncpath As String, ByRef strComputerName As String) As Boolean
        On Error GoTo ErrHandler
        Const ProcName As String = "GetComputerNameFromUncPath"
        ' InStr returns Integer; a position beyond the Short range raises an error that is logged,
        ' and the function returns False.
        Dim lngPlace As Short = InStr(3, strUncpath, "\")
        If (lngPlace > 0) Then
            strComputerName = Mid(strUncpath, 3, lngPlace - 3)
            GetComputerNameFromUncPath = True
        End If

ExitHandler:
        Exit Function

ErrHandler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", ProcName)
        GetComputerNameFromUncPath = False
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Trim turns Nothing into "", so null, empty and whitespace-only strings all count as empty.
    ''' </summary>
    Public Function ISEmpty(ByVal strName As String) As Boolean
        If Trim(strName) = "" Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If
    End Function

#End Region

#Region "ARK Manager Related and common"
    ''' <summary>
    ''' ToUnicode takes the UTF-16 bytes of the text and decodes them as if they were ANSI, so each
    ''' byte becomes a character; "AB" becomes "A", NUL, "B", NUL. FromUniCode reverses this by
    ''' encoding each character as one code page 1252 byte and decoding the byte pairs as UTF-16,
    ''' turning "A", NUL back into "A". Any other enum value returns Nothing.
    ''' </summary>
    Private Function ConvertText(ByVal strSource As String, ByVal enumType As NTFSAuditorCommon.mVariables.ConversionEnum) As String
        If enumType = NTFSAuditorCommon.mVariables.ConversionEnum.TOLowerCase Then
            ConvertText = strSource.ToLower
        ElseIf enumType = NTFSAuditorCommon.mVariables.ConversionEnum.ToUpperCase Then
            ConvertText = strSource.ToUpper
        ElseIf enumType = NTFSAuditorCommon.mVariables.ConversionEnum.ToUnicode Then
            Dim objBytes() As Byte
            Dim strBytes() As Byte

            objBytes = System.Text.Encoding.Unicode.GetBytes(strSource)
            strBytes = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.Unicode, objBytes)
            ConvertText = System.Text.Encoding.Unicode.GetString(strBytes)
        ElseIf enumType = NTFSAuditorCommon.mVariables.ConversionEnum.FromUniCode Then
            Dim strBytes() As Byte
            strBytes = System.Text.Encoding.GetEncoding(1252).GetBytes(strSource)
            ConvertText = System.Text.Encoding.Unicode.GetString(strBytes)
        Else
            ConvertText = Nothing
        End If
    End Function

    ''' <summary>
    ''' Maps a class name to a new manager object. Unknown names return Nothing, and an exception
    ''' from a constructor is logged and also returns Nothing.
    ''' </summary>
    Public Function CreateObjectForARKManager(ByVal strClassName As String) As Object
        Try
            Select Case strClassName
                Case "DataHandler"
                    CreateObjectForARKManager = New NTFSAuditorManager.DataHandler()
                Case "Domain"
                    CreateObjectForARKManager = New NTFSAuditorManager.Domain()
                Case "Enumerator"
                    CreateObjectForARKManager = New NTFSAuditorManager.Enumerator()
                Case "Reports"
                    CreateObjectForARKManager = New NTFSAuditorManager.Reports()
                Case RES_DB
                    CreateObjectForARKManager = New NTFSAuditorManager.Resource()
                Case Else
                    CreateObjectForARKManager = Nothing
            End Select
        Catch
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Main", "CreateObjectForManager ")
            CreateObjectForARKManager = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the report was created and then either shown in the viewer window or
    ''' exported through the dialog. intReportShowed is a Short holding True (-1) or 0 and is
    ''' converted to Boolean in Finally. The default FieldDisplayName is the literal text "Nothing",
    ''' which means no columns are renamed.
    ''' </summary>
    Public Function ShowReportViewer(ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, ByVal iReportViewerShowType As NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum, Optional ByVal FieldDisplayName As String = "Nothing", Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Const ProcName As String = "ShowReportViewer"

        Dim objCon As Object = True
        Dim objRec As Object = True
        Dim IsEval As Boolean
        Dim lngstrRow As Integer
        Dim objCommDatazedSQL As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim strReportHeaderName As String = ""
        Dim strCaptions() As String = Nothing
        Dim intReportShowed As Short = 0

        Try
            ' gVssEvalType = 1 sets the evaluation flag that is passed to the viewer constructor.
            If NTFSAuditorCommon.mGlob.gVssEvalType = 1 Then
                IsEval = True
            Else
                IsEval = False
            End If

            ' ObjFrm is late-bound. A blank query exits before the cursor or window lock is
            ' touched, and Finally still returns False.
            strReportHeaderName = ObjFrm.ReportHeaderName
            If ISEmpty(strQuery) Then Exit Function

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            objCon = CreateObject("ADODB.Connection")
            objRec = CreateObject("ADODB.Recordset")

            ' Painting of the form is frozen until LockWindowUpdate(0), which is called after the
            ' connection closes and again in Catch.
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            If OpenConnection(objCon, strDBFullPath) Then
                Err.Clear()
                If OpenRecordSet(objRec, strQuery, objCon, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic) Then
                    If FieldDisplayName <> "Nothing" Then
                        ' The first tab-separated token is skipped; token i renames field i-1. For
                        ' example, "x<TAB>Name<TAB>Size" renames fields 0 and 1 to Name and Size.
                        ' More captions than fields raise an error and lead to Catch.
                        strCaptions = FieldDisplayName.Split(Chr(9))
                        For lngstrRow = 1 To strCaptions.GetLength(0) - 1
                            CallByName(objRec.Fields(lngstrRow - 1), "Name", CallType.Let, strCaptions(lngstrRow))
                        Next
                    End If
                    ' The two constructor calls differ only in the ninth and tenth booleans, which
                    ' are swapped according to the show type.
                    If (iReportViewerShowType = NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow) Then
                        objCommDatazedSQL = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", NTFS_AUDITOR, NTFSAuditorCommon.mGlob.CurrentPath("", False), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), IsEval, NTFSAuditorCommon.mGlob.gstrLicenseDisplayName, 10, True, False, True, False)
                    Else
                        objCommDatazedSQL = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", NTFS_AUDITOR, NTFSAuditorCommon.mGlob.CurrentPath("", False), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), IsEval, NTFSAuditorCommon.mGlob.gstrLicenseDisplayName, 10, False, True, True, False)
                    End If

                    ' Colons, slashes and equals signs in the header become hyphens, so
                    ' "Share=C:/Data" becomes "Share-C--Data".
                    strReportHeaderName = strReportHeaderName.Replace(":", "-")
                    strReportHeaderName = strReportHeaderName.Replace("/", "-")
                    strReportHeaderName = strReportHeaderName.Replace("=", "-")
                    objCommDatazedSQL.AddReportHeader("Report Name", strReportHeaderName)
                    If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                        objCommDatazedSQL.AddReportHeader("Generated on", ReportGeneratedDate)
                    End If

                    ' In window mode, loading the viewer counts as success. In export mode,
                    ' ShowExportDialog must also return True.
                    If objCommDatazedSQL.CreateReportUsingRecordSet(objRec) Then
                        If iReportViewerShowType = NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                            If objCommDatazedSQL.LoadReportViewer Then
                                intReportShowed = True
                            End If
                        Else
                            If objCommDatazedSQL.LoadReportViewer Then
                                If objCommDatazedSQL.ShowExportDialog Then
                                    intReportShowed = True
                                End If
                            End If
                        End If

                    End If
                End If

                ' The recordset is closed only when the connection opened; the connection is
                ' closed in every case.
                Dim blnValue As Boolean = True
                CloseRecordset(objRec, blnValue)
            End If
            CloseConnection(objCon)
            LockWindowUpdate(0)

        Catch ex As Exception
            ' Any exception is logged, the window lock is released, both ADO objects are closed,
            ' and the result is forced to False.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", ProcName)
            LockWindowUpdate(0)
            CloseRecordset(objRec, True)
            CloseConnection(objCon)
            intReportShowed = 0
        Finally
            objCommDatazedSQL = Nothing
            ' Finally runs even after the early Exit Function, so every path returns this value.
            ShowReportViewer = intReportShowed
        End Try
    End Function

''' <summary>
''' The ADO.NET version of ShowReportViewer fills a DataSet table named "ResultTable". Permission
''' reports always use OLE DB against strDBFullPath. Other reports follow the back end: OLE DB for
''' MDB, or OpenSQLConnection with an empty argument for SQL, where strDBFullPath is not used.
''' Captions default to "" here, not "Nothing".
''' </summary>
Public Function ShowReportViewerEX(ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, ByVal iReportViewerShowType As NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Const ProcName As String = "ShowReportViewerEx"

        Dim IsEval As Boolean
        Dim lngstrRow As Integer
        Dim objCon As OleDb.OleDbConnection = Nothing
        Dim objConSql As SqlClient.SqlConnection = Nothing
        Dim objData As OleDb.OleDbDataAdapter = Nothing
        Dim objDataSql As SqlClient.SqlDataAdapter = Nothing
        Dim objRecord As DataSet = Nothing

        Dim objCommDatazedSQL As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim strReportHeaderName As String = ""

        Dim ConnSuccess As Boolean = False
        Dim strCaptions() As String = Nothing

        Dim intReportShowed As Short = 0

        Try
            If NTFSAuditorCommon.mGlob.gVssEvalType = 1 Then
                IsEval = True
            Else
                IsEval = False
            End If

            strReportHeaderName = ObjFrm.ReportHeaderName
            If ISEmpty(strQuery) Then Exit Function

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            If Not IsPermissionReport Then
                ' If the back end is neither MDB nor SQL, ConnSuccess stays False, no report is
                ' built, and the function returns False.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ConnSuccess = DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(objCon, strDBFullPath)
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    ConnSuccess = OpenSQLConnection(objConSql, "")
                End If
            Else
                ConnSuccess = DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(objCon, strDBFullPath)
            End If

            If ConnSuccess Then
                If Not IsPermissionReport Then

                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        objData = New OleDb.OleDbDataAdapter(strQuery, objCon)
                        objRecord = New DataSet
                        objData.Fill(objRecord, "ResultTable")
                    ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        objDataSql = New SqlClient.SqlDataAdapter(strQuery, objConSql)
                        objRecord = New DataSet
                        objDataSql.Fill(objRecord, "ResultTable")
                    End If
                Else
                    objData = New OleDb.OleDbDataAdapter(strQuery, objCon)
                    objRecord = New DataSet
                    objData.Fill(objRecord, "ResultTable")
                End If

                If Not (IsPermissionReport) Then
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        ' The rows are already copied into the DataSet, so the SQL connection can
                        ' be closed before the report is built.
                        objDataSql = Nothing
                        CloseSQLConnection(objConSql, True)
                    End If
                End If


                Err.Clear()
                ' Uses the same rule as ShowReportViewer: token 0 is ignored, and token i becomes
                ' the name of column i-1 of ResultTable.
                If Not ISEmpty(FieldDisplayName) Then
                    strCaptions = FieldDisplayName.Split(Chr(9))
                    For lngstrRow = 1 To strCaptions.GetLength(0) - 1
                        objRecord.Tables("ResultTable").Columns(lngstrRow - 1).ColumnName = strCaptions(lngstrRow)
                    Next
                End If

                ' This overrides the gVssEvalType result from above, so the viewer's evaluation
                ' flag here follows GB_FullVersion alone.
                If NTFSAuditorCommon.mGlob.GB_FullVersion Then
                    IsEval = False
                Else
                    IsEval = True
                End If

                If iReportViewerShowType = NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                    objCommDatazedSQL = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", NTFS_AUDITOR, NTFSAuditorCommon.mGlob.CurrentPath("", False), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), IsEval, NTFSAuditorCommon.mGlob.gstrLicenseDisplayName, 10, True, False, True, False)
                Else
                    objCommDatazedSQL = New Pelvera.ReportViewer.Manager.Main("NTFS Security Auditor", "2.0", NTFS_AUDITOR, NTFSAuditorCommon.mGlob.CurrentPath("", False), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), IsEval, NTFSAuditorCommon.mGlob.gstrLicenseDisplayName, 10, False, True, True, False)
                End If

                strReportHeaderName = strReportHeaderName.Replace(":", "-")
                strReportHeaderName = strReportHeaderName.Replace("/", "-")
                strReportHeaderName = strReportHeaderName.Replace("=", "-")
                objCommDatazedSQL.AddReportHeader("Report Name", strReportHeaderName)

                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    objCommDatazedSQL.AddReportHeader("Generated on", ReportGeneratedDate)
                End If

                ' No extra header is added only when both names keep their "Nothing" default.
                ' Otherwise a domain other than "" or "Nothing" wins, and the server is shown in
                ' its place.
                If Not (strDomainName = "Nothing" And strHostName = "Nothing") Then
                    If strDomainName <> "" And strDomainName <> "Nothing" Then
                        objCommDatazedSQL.AddReportHeader("Domain ", strDomainName)
                    Else
                        objCommDatazedSQL.AddReportHeader("Server ", strHostName)
                    End If
                End If

                ' The success rule matches ShowReportViewer: window mode needs LoadReportViewer,
                ' and export mode also needs ShowExportDialog.
                If objCommDatazedSQL.CreateReportUsingDataTable(objRecord.Tables("ResultTable")) Then
                    If iReportViewerShowType = NTFSAuditorCommon.mVariables.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                        If objCommDatazedSQL.LoadReportViewer Then
                            intReportShowed = True
                        End If
                    Else
                        If objCommDatazedSQL.LoadReportViewer Then
                            If objCommDatazedSQL.ShowExportDialog Then
                                intReportShowed = True
                            End If
                        End If
                    End If
                End If
            End If

            ' The OLE DB close is called on SQL paths too, where objCon is still Nothing.
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(objCon)
            LockWindowUpdate(0)

        Catch ex As Exception
            ' The error is logged, painting is unlocked, both connection kinds are closed
            ' whichever was used, and the result is forced to False.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", ProcName)
            LockWindowUpdate(0)
            DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(objCon)
            CloseSQLConnection(objConSql, True)
            intReportShowed = 0
        Finally
            objCommDatazedSQL = Nothing
            ' Finally sets the return value on every path, including the early exit for a blank
            ' query.
            ShowReportViewerEX = intReportShowed
        End Try
    End Function
#End Region

End Module
End Namespace
