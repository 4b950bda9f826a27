Option Strict Off
Option Explicit On

Namespace ReportScheduling
Partial Module DatabaseHelper

#Region "API Functions used in project get project related information"

    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean
        Dim lObj_Connection As Object = Nothing
        Dim lObj_RecordSet As Object = Nothing
        Dim lBool_Succeeded As Boolean
        'This function runs a query and checks to see if there are any records. It will return True if there are and false if
        'there are not

        'For trapping errors.
        On Error GoTo ERR_TRAP

        ' A value of MDB selects the plain ADO helpers; any other value uses the Ex helpers.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            lObj_Connection = CreateObject("ADODB.Connection")
            lObj_RecordSet = CreateObject("ADODB.Recordset")

            'Attempt to open the connection and if it works, continue.
            If OpenConnection(lObj_Connection, AStr_DbFullName) = True Then
                'Attempt to open the recordset and if it works, continue.
                If OpenRecordSet(lObj_RecordSet, AStr_Query, lObj_Connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                    ' On a forward-only, read-only cursor, EOF straight after opening means the
                    ' query returned no rows.
                    HasData = Not (lObj_RecordSet.EOF)
                    lBool_Succeeded = True
                    CloseRecordset(lObj_RecordSet, lBool_Succeeded)
                End If

                CloseConnection(lObj_Connection)
            End If

        Else
            If OpenDBConnectionEx(lObj_Connection, AStr_DbFullName) = True Then

                If NTFSAuditorCommon.mGlob.OpenRecordsetEx(lObj_Connection, lObj_RecordSet, AStr_Query) = True Then
                    HasData = Not (lObj_RecordSet.EOF)
                    CloseRecordsetEx(lObj_RecordSet)
                End If

                CloseDBConnectionEx(lObj_Connection)
            End If
        End If

        'This is where we land if there was no error.
EXIT_HERE:
        ' This cleanup runs after both the normal path and an error trap, so whatever recordset or
        ' connection is still set gets closed with the helper that matches the back end.
        If (Not lObj_RecordSet Is Nothing) Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                lBool_Succeeded = True
                CloseRecordset(lObj_RecordSet, lBool_Succeeded)
            Else
                CloseRecordsetEx(lObj_RecordSet)
            End If
        End If
        If Not lObj_Connection Is Nothing Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(lObj_Connection)
            Else
                CloseDBConnectionEx(lObj_Connection)
            End If
        End If

        Exit Function

        'This is where we land if there was an error. We write the error information to the log and resume at the end.
ERR_TRAP:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "HasData")
        ' Resume clears the error and goes to cleanup, so the function returns False unless the
        ' EOF check already ran.
        Resume EXIT_HERE
    End Function

#End Region

End Module

End Namespace
