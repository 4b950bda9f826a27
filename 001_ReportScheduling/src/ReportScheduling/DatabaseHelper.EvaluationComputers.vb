Namespace ReportScheduling
''' <summary>
''' Evaluation checks of computers and scan profiles, the object type of a permission report,
''' and scan-profile helpers (clear the applied profile, preview a profile, product name).
''' The evaluation checks only answer the question their callers ask; the callers decide
''' (they run them when mGlob.GB_FullVersion is False).
''' </summary>
Partial Module DatabaseHelper
    ''' <summary>
    ''' Fills the dictionary with the computers an evaluation copy has reported on (server name ->
    ''' domain name, rows of tblEvalComputerInfo in ARKevn.dat, at most three distinct names).
    ''' Names already present are kept. False when the store cannot be read.
    ''' </summary>
    Public Function GetAppEvalComputerList(ByRef EvaluationComputerList As Dictionary(Of String, String)) As Boolean
        Dim cn As Object = CreateObject("ADODB.Connection")
        Dim rs As Object = CreateObject("ADODB.Recordset")
        Try
            If EvaluationComputerList Is Nothing Then EvaluationComputerList = New Dictionary(Of String, String)
            If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, NTFSAuditorCommon.mGlob.CurrentPath("ARKevn.dat", True)) Then Return False
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "SELECT * FROM [tblEvalComputerInfo]", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then Return False
            Dim ctr As Integer = 0
            While Not rs.EOF And ctr < 3
                Dim strServer As String = CStr(NTFSAuditorCommon.mGlob.Nvl(rs("Server Name").Value, ""))
                If Not EvaluationComputerList.ContainsKey(strServer) Then
                    EvaluationComputerList.Add(strServer, CStr(NTFSAuditorCommon.mGlob.Nvl(rs("Domain Name").Value, "")))
                    ctr += 1
                End If
                rs.MoveNext()
            End While
            Return True
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "GetAppEvalComputerList")
            Return False
        Finally
            NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            NTFSAuditorCommon.mGlob.CloseConnection(cn)
        End Try
    End Function

    ''' <summary>True when the computer is one of the evaluation copy's computers (case ignored).</summary>
    Public Function LookupEvaluationComputerList(ByVal strComputerName As String) As Boolean
        Dim evalComputers As New Dictionary(Of String, String)
        GetAppEvalComputerList(evalComputers)
        For Each Key As String In evalComputers.Keys
            If String.Equals(Key, strComputerName, StringComparison.InvariantCultureIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when every selected computer is one of the evaluation copy's computers; False for an
    ''' empty selection or at the first computer that is not.
    ''' </summary>
    Public Function LookupEvaluationListtoSelectedList(ByVal ComputerNames As Dictionary(Of String, String)) As Boolean
        Dim evalComputers As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        GetAppEvalComputerList(evalComputers)
        Dim bReturn As Boolean = False
        For Each Key As String In ComputerNames.Keys
            If evalComputers.ContainsKey(Key) Then
                bReturn = True
            Else
                Return False
            End If
        Next
        Return bReturn
    End Function

    ''' <summary>
    ''' Whether a scan profile keeps to the evaluation copy's single domain: every domain of the
    ''' profile must be the evaluation domain recorded in ARKevn.dat (tblEvalInfo, case ignored).
    ''' While no evaluation domain is recorded yet, a profile of at most one domain is valid
    ''' (its domain becomes the evaluation domain when a report runs on it). False when the
    ''' profile's domains cannot be read.
    ''' </summary>
    Public Function IsValidScanProfileDomainList(ByVal strProfileName As String) As Boolean
        Try
            Dim varDomains As Object = Nothing
            Dim varEntries As Object = Nothing
            If Not DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(strProfileName, varDomains, varEntries, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) Then Return False
            If IsNothing(varDomains) Then Return True
            Dim varEvalDomains As Object = Nothing
            NTFSAuditorCommon.mGlob.GetAppEvalDomainList(varEvalDomains)
            If IsNothing(varEvalDomains) Then
                Return UBound(varDomains) <= 0
            End If
            For i As Integer = 0 To UBound(varDomains)
                Dim blnFound As Boolean = False
                For j As Integer = 0 To UBound(varEvalDomains)
                    If String.Equals(CStr(varDomains(i)), CStr(varEvalDomains(j)), StringComparison.InvariantCultureIgnoreCase) Then
                        blnFound = True
                        Exit For
                    End If
                Next
                If Not blnFound Then Return False
            Next
            Return True
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "IsValidScanProfileDomainList")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Object type a permission report lists: the folder reports (Report211, 213, 214, 222, 224)
    ''' folders, the file reports (Report212, 215, 223, 225) files - the same split 005's
    ''' collector makes; any other report ObjectTypeUnknown.
    ''' </summary>
    Public Function GetPermReportObjectTypeForID(ByVal strReportID As String) As NTFSAuditorCommon.mVariables.ObjectTypeEnum
        Select Case Trim(strReportID)
            Case "Report211", "Report213", "Report214", "Report222", "Report224"
                Return NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders
            Case "Report212", "Report215", "Report223", "Report225"
                Return NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles
            Case Else
                Return NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeUnknown
        End Select
    End Function

    ''' <summary>
    ''' Clears the scan profile applied to the domain tree (DomainProfileName); the trees show
    ''' the whole network again when next filled. Every caller passes False.
    ''' </summary>
    Public Sub ClearDomainProfile(ByVal blnRefresh As Boolean)
        DomainProfileName = String.Empty
    End Sub

    ''' <summary>Shows 004's preview of a scan profile (its domains, computers and shares).</summary>
    Public Sub PreviewScanProfile(ByVal strProfileName As String)
        Try
            Dim objProfile As New NTFSAuditorDomainScanner.ScanProfile()
            If objProfile.Initialize(NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mVariables.PRODUCT_VERSION_NUMBER) Then
                objProfile.ShowPreview(strProfileName)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, NTFSAuditorCommon.mGlob.PRODUCT_NAME)
        End Try
    End Sub

    ''' <summary>The product's name (mGlob.PRODUCT_NAME, "NTFS Security Auditor").</summary>
    Public Function GetProductName() As String
        Return NTFSAuditorCommon.mGlob.PRODUCT_NAME
    End Function
End Module
End Namespace
