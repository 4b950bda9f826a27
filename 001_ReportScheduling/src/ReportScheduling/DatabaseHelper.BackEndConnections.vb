' Saves one report's folder-permission options to a SQL Server back-end table, and holds the ADO
' connection and recordset helpers that this save and other callers use. A connection is opened
' from the back-end settings in ADConnectionManager, and a recordset is opened on it. The close
' helpers then release both and set the caller's variable to Nothing. Each helper acts only when
' the back end is SQL: otherwise the open functions return False and the close subs do nothing.
' Errors are logged through WriteToLog rather than raised, so callers must check the Boolean
' results.
Namespace ReportScheduling
Partial Module DatabaseHelper

#Region " NTFSAuditor MDB Saving and retrieving - Saving of Builtin Report Level Options for Folder Permissions "

    ''' <summary>
    ''' Writes a single options row for the report, with each flag stored as "Y" or "N".
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQL(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByVal blnIncludeMemberShip As Boolean, ByVal blnIncludeSID As Boolean)

        ' Any runtime error jumps to ErrorHandler1. That handler logs the error and resumes at
        ' ErrorHandler, so the cleanup still runs.
        On Error GoTo ErrorHandler1

        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strHideIdenticalPermissions As String, strIncludeMembership As String = String.Empty
        Dim strIncludeSID As String = String.Empty

        ' Nothing is written when either the database path or the report ID is empty.
        If Not ISEmpty(strDBFullPath) And Not ISEmpty(strReportID) Then
            ' ZapSQLTable is given a condition on this report's ID before the insert, so the new
            ' row follows the removal of the report's earlier options.
            Call ZapSQLTable("[BRtblFolderPermReportLevelOptions]", strDBFullPath, "[ReportID] = " & Quotes(strReportID))
            If OpenDBConnectionEx(objConnection, strDBFullPath) = True Then
                ' The condition 1=2 matches no rows. The recordset therefore opens empty and
                ' serves only as the target for AddNew.
                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [BRtblFolderPermReportLevelOptions] WHERE 1=2") = True Then
                    ' For example, True is stored as "Y" and False as "N". The two flags below are
                    ' converted the same way.
                    strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")

                    strIncludeMembership = IIf(blnIncludeMemberShip = True, "Y", "N")
                    strIncludeSID = IIf(blnIncludeSID = True, "Y", "N")

                    objRecordset.AddNew()
                    objRecordset("ReportID").Value = strReportID
                    objRecordset("Hide Identical Permissions").Value = strHideIdenticalPermissions
                    objRecordset("Include Membership").Value = strIncludeMembership
                    objRecordset("Include SID").Value = strIncludeSID

                    ' Update commits the row started by AddNew to the table.
                    objRecordset.Update()

                    Call CloseRecordsetEx(objRecordset)
                End If
                Call CloseDBConnectionEx(objConnection)
            End If
        End If

' Reached after a normal finish and after an error. The close helpers have already set closed
' objects to Nothing, so those objects are skipped here.
ErrorHandler:

        If objRecordset IsNot Nothing Then Call CloseRecordsetEx(objRecordset)
        If objConnection IsNot Nothing Then Call CloseDBConnectionEx(objConnection)

        Exit Sub

ErrorHandler1:

        Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SaveFolderPermBuiltinReportLevelOptionsSQL")

        Resume ErrorHandler

    End Sub

#End Region

#Region " SQL DB Code "

    ''' <summary>
    ''' Returns True only after Open succeeds, and strDestDBId becomes the Initial Catalog. If an
    ''' error occurs after the object is created, objCnSrc may still hold the unopened connection.
    ''' </summary>
    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean

        Dim strConnString As String = String.Empty, strAlias As String = String.Empty
        Dim strDSN As String = String.Empty
        Dim lngErrNo As Integer
        Dim strErrDesc As String
        Dim blnSuccess As Boolean

        strAlias = String.Empty

        blnSuccess = False

        objCnSrc = Nothing

        Try

            ' Only BackEndDatabase = SQL is handled; for any other value the function returns
            ' False and objCnSrc stays Nothing.
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                objCnSrc = CreateObject("ADODB.Connection")

                ' SQL authentication signs in with the stored SQL user name and password, and Windows
                ' authentication uses Windows integrated security.
                If NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                    ' If the mode is neither SQL nor Windows authentication, no connection string
                    ' is set, so Open fails and the Catch returns False.
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & NTFSAuditorCommon.ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";User ID=" & NTFSAuditorCommon.ADConnectionManager.SQLServerUserName & ";Password=" & NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword
                ElseIf NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & NTFSAuditorCommon.ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";Integrated Security=SSPI"
                End If

                objCnSrc.open()

                blnSuccess = True
            End If

        Catch eX As Exception
            ' In the Catch, Err carries the number and description of the caught exception, and
            ' these are what get logged.
            lngErrNo = Err.Number
            strErrDesc = Err.Description

            blnSuccess = False

            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "OpenDBConnectionEx")
        End Try

        OpenDBConnectionEx = blnSuccess

    End Function

    ''' <summary>
    ''' Closes the connection only when its state is 1 (open), then clears the caller's reference
    ''' through ByRef. Resume Next lets the reference be cleared even if Close raises an error.
    ''' </summary>
    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)

        On Error GoTo ErrorHandler

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            Err.Clear()
            If objCnSrc IsNot Nothing Then
                Err.Clear()
                If objCnSrc.state = 1 Then
                    objCnSrc.Close()
                End If

                Err.Clear()
                objCnSrc = Nothing
            End If
        End If

        Exit Sub

ErrorHandler:

        Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CloseDBConnectionEx")

        Resume Next

    End Sub

    ''' <summary>
    ''' Behaves like CloseDBConnectionEx, but for a recordset.
    ''' </summary>
    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)

        On Error GoTo ErrorHandler

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            Err.Clear()
            If objRsSrc IsNot Nothing Then
                Err.Clear()
                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If

                Err.Clear()
                objRsSrc = Nothing
            End If
        End If

        Exit Sub

ErrorHandler:

        Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CloseRecordsetEx")

        Resume Next

    End Sub

    ''' <summary>
    ''' A new recordset is created only when objRsSrc is Nothing, so Location applies only to new
    ''' objects. An existing open recordset is closed and reused with its current cursor location.
    ''' The keyset cursor and optimistic lock allow rows to be edited and added.
    ''' </summary>
    Public Function OpenRecordsetEx_WithLocation(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String, ByVal Location As NTFSAuditorCommon.mGlob.CursorLocationEnum) As Boolean

        Dim blnSuccess As Boolean = False

        Try

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                    objRsSrc.CursorLocation = Location
                End If

                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If

                Err.Clear()

                objRsSrc.open(strQuery, objCnSrc, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenKeyset, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)

                blnSuccess = True
            End If

        Catch eX As Exception
            blnSuccess = False
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "OpenRecordsetExWithLocation")
        End Try

        OpenRecordsetEx_WithLocation = blnSuccess

    End Function

    ''' <summary>
    ''' Opens a connection to the named database and then hands the query to mGlob.OpenRecordsetEx.
    ''' If the connection fails, it returns False without opening a recordset. The caller gets both
    ''' objects back and must close them itself.
    ''' </summary>
    Public Function GetSQLRecordSet(ByRef objCnSRC As Object, ByRef objSQLRS As Object, ByVal strSQLDatabaseName As String, ByVal strQuery As String) As Boolean

        Dim blnSuccess As Boolean = False

        Try

            If OpenDBConnectionEx(objCnSRC, strSQLDatabaseName) Then
                blnSuccess = NTFSAuditorCommon.mGlob.OpenRecordsetEx(objCnSRC, objSQLRS, strQuery)
            End If

        Catch exp As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSQLRecordSet")
        End Try

        GetSQLRecordSet = blnSuccess

    End Function

#End Region

End Module
End Namespace
