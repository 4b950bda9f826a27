' Reads and writes program settings through either an ADO connection to an MDB file or a SQL
' Server database, choosing the path on each call from ADConnectionManager.BackEndDatabase.
' GetConfigPaneSetting reads two property rows, and InitializeEnumSettings combines them with the
' mode found in a settings file to set ADConnectionManager.EnumerationMode and the matching radio
' button on the configuration form. CheckSQLExistence tests a server by opening and closing an ADO
' connection to Master. OpenSQLConnection and CloseSQLConnection open and close a SqlClient
' connection built from the server and credentials stored on ADConnectionManager. ZapSQLTable
' deletes rows from a named table, and GetTables maps a report name to bracketed table names.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports NTFSAuditorCommon
Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' Prefix put in front of table names by GetTables on the SQL back end, so "Domains-Summary"
    ''' gives "[DomtblDomainSummary]" there and "[tblDomainSummary]" under MDB, where the prefix
    ''' stays empty.
    ''' </summary>
    Public Const DOM_DB As String = "Dom"

    ''' <summary>
    ''' Both ByRef strings keep their incoming values when their property row is absent. The result
    ''' is False when the connection or recordset fails to open, when the table is empty, or when an
    ''' exception occurs.
    ''' </summary>
    Public Function GetConfigPaneSetting(Optional ByRef strShowActionPane As String = "", Optional ByRef strAutoHideMode As String = "") As Boolean

        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnGridRowAdded As Boolean = False
        Dim blnAdded As Boolean = False
        Try
            ' Only the MDB path creates the ADO objects here; the SQL path leaves both variables
            ' Nothing and relies on OpenDBConnectionEx and OpenRecordsetEx to supply them.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                objRecordSet = CreateObject("ADODB.Recordset")

                blnAdded = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Filter"))
            Else
                blnAdded = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter"))
            End If


            If blnAdded Then

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    'Open reccordset
                    blnGridRowAdded = OpenRecordSet(objRecordSet, "Select * from tblCustomPropertySettings", objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
                Else
                    ' On SQL the table name is built inside brackets from the prefix that
                    ' GetTableResName returns for the "Filter" section.
                    blnGridRowAdded = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [" + StartupHelpers.GObj_DataHandler.GetTableResName("Filter") + "tblCustomPropertySettings]")
                End If
                If blnGridRowAdded Then
                    While Not objRecordSet.EOF

                        ' Rows with any other property name are skipped, and if a name repeats,
                        ' the last row read wins.
                        Select Case objRecordSet("Property Name").Value
                            Case "ShowConfigPane"
                                strShowActionPane = objRecordSet("Property Value").Value
                            Case "EnumMode"
                                strAutoHideMode = objRecordSet("Property Value").Value
                        End Select
                        objRecordSet.MoveNext()
                        ' This is set for every row, so any non-empty table returns True even when
                        ' neither property was found.
                        GetConfigPaneSetting = True
                    End While
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordSet, True)
                    Else
                        CloseRecordsetEx(objRecordSet)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If
        Catch ex As Exception
            GetConfigPaneSetting = False
        Finally
            ' The close calls are repeated here so they also run when an exception skips the ones
            ' in the Try block.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordSet, True)
            Else
                CloseRecordsetEx(objRecordSet)
            End If
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If
        End Try


    End Function


    ''' <summary>
    ''' The return value of GetConfigPaneSetting is ignored. If the read fails, both strings stay
    ''' empty and the non-"Y" branch runs. Both branches set the same mode and radio button, and
    ''' only the "Y" branch also calls ShowEnumerationSettings("enumeration").
    ''' </summary>
    Public Sub InitializeEnumSettings()
        Dim intEnumMode As Integer
        Dim strShowActionPane As String = String.Empty
        Dim strAutoHideMode As String = String.Empty
        Try
            GetConfigPaneSetting(strShowActionPane, strAutoHideMode)
            Dim strConfigSettingPath As String = "Settings"
            ' The settings file is looked up in the "Settings" folder path returned by
            ' mGlob.CurrentPath.
            StartupHelpers.FindEnumMode(System.IO.Path.Combine(mGlob.CurrentPath(strConfigSettingPath, True), SQL_SERVER_SETTINGS), intEnumMode)
            ' The match is exact and case-sensitive, so "y" or " Y" takes the Else branch.
            If IIf(strShowActionPane = "Y", True, False) Then
                ' intEnumMode starts at 0, and any nonzero mode read from the file is stored as
                ' ActiveDirectory, so EnumerationMode is only ever BrowserService or
                ' ActiveDirectory here.
                If intEnumMode = 0 Then
                    ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService
                Else
                    ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory
                End If
                '---start: set Flag values
                If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                    ' The form may not exist yet; in that case only EnumerationMode is set and no
                    ' radio button is touched.
                    If NTFSAUDITOR.frmConfigurationSettings IsNot Nothing Then
                        NTFSAUDITOR.frmConfigurationSettings.NetBrowserRadio.Checked = True
                    End If
                ElseIf ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                    If NTFSAUDITOR.frmConfigurationSettings IsNot Nothing Then
                        NTFSAUDITOR.frmConfigurationSettings.AdRadio.Checked = True
                    End If
                End If
                '----end
                ShowEnumerationSettings("enumeration")
            Else
                If intEnumMode = 0 Then
                    ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService
                Else
                    ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory
                End If
                '---start: set Flag values
                If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                    If NTFSAUDITOR.frmConfigurationSettings IsNot Nothing Then
                        NTFSAUDITOR.frmConfigurationSettings.NetBrowserRadio.Checked = True
                    End If
                ElseIf ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                    If NTFSAUDITOR.frmConfigurationSettings IsNot Nothing Then
                        NTFSAUDITOR.frmConfigurationSettings.AdRadio.Checked = True
                    End If
                End If
                '----end
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so an exception before the assignments leaves
            ' EnumerationMode at whatever value it already had.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "InitializeEnumSettings")
        End Try
    End Sub


    ''' <summary>
    ''' Only the name "Domains-Summary" fills the array, with a single bracketed table name; the SQL
    ''' prefix comes from DOM_DB.
    ''' </summary>
    Public ReadOnly Property GetTables(ByVal tabname As String) As Object
        Get
            Dim TabArray() As String
            Dim strDBSectionName As Object = String.Empty

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                strDBSectionName = DOM_DB
            End If
            Select Case tabname
                Case "Domains-Summary"
                    ReDim TabArray(0)
                    TabArray(0) = "[" & strDBSectionName & "tblDomainSummary]"
            End Select
            GetTables = VB6.CopyArray(TabArray)
        End Get
    End Property

    ''' <summary>
    ''' Success means the server accepted a login to Master. On failure the error is logged, shown
    ''' in a message box, and False is returned.
    ''' </summary>
    Public Function CheckSQLExistence(ByVal strServerName As String, ByVal DatabaseName As String, Optional ByVal iAuthMode As Integer = 0, Optional ByVal strUserName As String = Nothing, Optional ByVal strPassword As String = Nothing) As Boolean
        Dim lngErrNo As Integer
        Dim strErrDesc As String
        Dim blnFlag As Boolean = False
        Dim objDbConnection As Object = Nothing
        Try
            objDbConnection = CreateObject("ADODB.Connection")
            ' Mode 1 uses a SQL login and mode 0 integrated security, both against strServerName
            ' (the server typed in the dialog). Any other mode leaves the connection
            ' string unset, so Open fails and False is returned.
            If iAuthMode = 1 Then
                objDbConnection.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;User ID=" & strUserName & ";Password=" & strPassword
            ElseIf iAuthMode = 0 Then
                objDbConnection.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;Integrated Security=SSPI"
            End If
            objDbConnection.open()
            blnFlag = True
        Catch ex As Exception
            ' Err still holds the exception's number and description inside the Catch, so they are
            ' copied for the message box text.
            lngErrNo = Err.Number
            strErrDesc = Err.Description
            blnFlag = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CheckSQLExistence")
            MessageBox.Show("Error occured while opening connection " & vbCrLf & lngErrNo & vbCrLf & strErrDesc, NTFS_AUDITOR, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' blnFlag becomes True only after Open succeeds, so Close is called only on a
            ' connection that actually opened.
            If blnFlag Then
                objDbConnection.Close()
            End If
        End Try
        CheckSQLExistence = blnFlag
    End Function


    ''' <summary>
    ''' When the back end is not SQL, nothing is opened, objConnectionObject is left as it was, and
    ''' False is returned. On success the caller owns the open connection, and CloseSQLConnection is
    ''' the matching close.
    ''' </summary>
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean

        Dim bRetValue As Boolean = False
        Dim strConnString As String = String.Empty

        Try

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                If ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                    strConnString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                    strConnString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
                End If
                ' If CurrentAuthMode is neither value, the connection string stays empty and Open
                ' throws; the Catch then logs the error and returns False.
                objConnectionObject = New SqlConnection(strConnString)
                objConnectionObject.Open()
                bRetValue = True
            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "OpenSQLConnection")
            bRetValue = False
        Finally
        End Try

        OpenSQLConnection = bRetValue 'return value

    End Function

    ''' <summary>
    ''' Returns True only when an open connection was actually closed; Nothing or an already closed
    ''' connection returns False. With SetNothing the caller's reference is cleared in Finally, even
    ''' when Close throws.
    ''' </summary>
    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean

        Dim bRetValue As Boolean = False

        Try
            If Not (objConnectionObject Is Nothing) Then 'Do we have an 'is open object?
                If (objConnectionObject.State = ConnectionState.Open) Then      'Is it open
                    objConnectionObject.Close() 'close it
                    bRetValue = True
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CloseSQLConnection")
            bRetValue = False
        Finally
            If SetNothing Then
                objConnectionObject = Nothing
            End If
        End Try

        CloseSQLConnection = bRetValue
        'Return value
    End Function

    ''' <summary>
    ''' The table name and condition are pasted into the SQL as given. The condition omits the word
    ''' Where; for example, "ID = 5" on table T runs "Delete from T Where ID = 5". The result is
    ''' True once Execute succeeds.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        Dim m_blnStatus As Boolean
        Dim m_objConnection As Object = Nothing
        Try
            If OpenDBConnectionEx(m_objConnection, Astr_DbName) Then
                ' An empty condition deletes every row.
                m_objConnection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                m_blnStatus = True
            End If
            CloseDBConnectionEx(m_objConnection)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "ZapSQLTable")
            ' This close covers the case where Execute threw before the close in the Try block was
            ' reached.
            CloseDBConnectionEx(m_objConnection)
        End Try
        ZapSQLTable = m_blnStatus
    End Function
End Module
End Namespace
