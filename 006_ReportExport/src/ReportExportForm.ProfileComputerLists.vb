Option Strict Off
Option Explicit On

Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form
#Region "Combined"

    ''' <summary>
    ''' Stores a computer list for each domain of the scan profile that has none yet. Errors go to
    ''' the error log.
    ''' </summary>
    Private Sub EnsureProfileComputerLists(ByRef Gstr_DataTimeStamp As String, ByVal Gstr_TableTimeStamp As String, ByRef blnBuiltinReports As Short, ByRef Gstr_ProfileName As String, ByRef objReportType As ScheduleHelpers.ProfileType2)
        On Error GoTo ErrHandler : Dim blnAuditComputer As Boolean
        Dim counter As Integer : Dim strQuery As String
        Dim objDomainList As Object = Nothing
        Dim objTrustDomainList As Object = Nothing
        Dim objNDSTreeList As Object = Nothing
        Dim objComputerCount As Object = Nothing
        strQuery = String.Empty

        'first retrieve the domain information 
        If ScheduleHelpers.GetDomainListForScanProfile(Gstr_ProfileName, objDomainList, objComputerCount, Gstr_TableTimeStamp) Then
            If Not (IsNothing(objDomainList)) Then
                ' The domain list comes back as an Object holding an array, so UBound and indexing
                ' are late-bound.
                For counter = 0 To (UBound(objDomainList))
                    blnAuditComputer = True
                    strQuery = "SELECT [Profile Name] FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblProfileComputerList] WHERE [Profile Name] = " & _
                                                         ScheduleHelpers.Quotes(Gstr_ProfileName) & " AND [Domain Name] = " & ScheduleHelpers.Quotes(objDomainList(counter))
                    ' A list is saved only when no row exists for this profile and domain, so
                    ' stored lists are left as they are.
                    If (Not Me.RecordExists(strQuery, Gstr_DataTimeStamp)) Then
                        blnAuditComputer = ScheduleHelpers.SaveComputerListForScanProfile(Gstr_DataTimeStamp, Gstr_ProfileName, objReportType, CStr(objDomainList(counter)), _dataHandler.Gstr_TableTimeStamp)
                    End If
                Next counter
            End If
        End If

CleanUp:
        If Not (IsNothing(objDomainList)) Then
            objDomainList = Nothing
        End If

        If Not (IsNothing(objNDSTreeList)) Then
            objNDSTreeList = Nothing
        End If
        Exit Sub
ErrHandler:
        ScheduleHelpers.WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "PrepareBuiltinReportData", Nothing)
        ' Any error, even one from a single domain, skips all remaining domains; cleanup still
        ' runs.
        Resume CleanUp
    End Sub
#End Region

End Class
