' Adds default rows to the tip-setting and custom-property-setting tables when either table is
' empty. Recordsets are opened directly through ADO for an MDB back end and through
' OpenRecordsetEx otherwise.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports NTFSAuditorCommon
Imports NTFSAuditorCommon.mGlob
Partial Public Class DataHandler

#Region "Private Functions"

    ''' <summary>
    ''' DBObject serves both as the connection that the recordsets are opened on and as the object
    ''' that runs the inserts.
    ''' </summary>
    Private Sub SeedDefaultSettings(ByRef DBObject As Object)
        Dim rs As Object = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            rs = CreateObject("ADODB.Recordset")
            rs.Open("Select * from [tblTipSetting]", DBObject, App.SystemReport.DatabaseHelpers.AdoCursorType.adOpenForwardOnly, App.SystemReport.DatabaseHelpers.AdoLockType.adLockOptimistic)
        Else
            OpenRecordsetEx(DBObject, rs, "Select * from [tblTipSetting]")
        End If
        ' EOF and BOF are both true only when the table has no rows, so a table with any row is
        ' left unchanged.
        If rs.EOF And rs.bof Then
            ' The insert returns no recordset (adExecuteNoRecords).
            DBObject.execute("insert into [tblTipSetting] values ('Y')", , adExecuteNoRecords)
        End If
        ' The recordset must be closed here because ADO refuses to open an already open recordset
        ' again.
        rs.Close()


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            rs.Open("Select * from [tblCustomPropertySettings]", DBObject, App.SystemReport.DatabaseHelpers.AdoCursorType.adOpenForwardOnly, App.SystemReport.DatabaseHelpers.AdoLockType.adLockOptimistic)
        Else
            OpenRecordsetEx(DBObject, rs, "Select * from tblCustomPropertySettings")
        End If
        ' The recordset is not requeried after each insert, so its EOF/BOF state stays as it was
        ' when opened. An empty table therefore gets all five defaults, and a table with any row
        ' gets none.
        If rs.EOF And rs.bof Then
            DBObject.execute("insert into tblCustomPropertySettings values ('ShowActionPane','Y')", , adExecuteNoRecords)
        End If

        If rs.EOF And rs.bof Then
            DBObject.execute("insert into tblCustomPropertySettings values ('AutoHideMode','Y')", , adExecuteNoRecords)
        End If

        If rs.EOF And rs.bof Then
            DBObject.execute("insert into tblCustomPropertySettings values ('ActionPaneAlertMSG','Y')", , adExecuteNoRecords)
        End If

        If rs.EOF And rs.bof Then
            DBObject.execute("insert into tblCustomPropertySettings values ('ShowConfigPane','Y')", , adExecuteNoRecords)
        End If

        If rs.EOF And rs.bof Then
            DBObject.execute("insert into tblCustomPropertySettings values ('Startup','Y')", , adExecuteNoRecords)
        End If
        rs.Close()
        rs = Nothing
    End Sub

#End Region

End Class
