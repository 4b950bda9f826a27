Namespace ReportScheduling
Partial Module DatabaseHelper
    ''' <summary>
    ''' Month names in calendar order, as the schedule stores them (upper-cased and joined with
    ''' " | " by its callers).
    ''' </summary>
    Public Function GetMonthNames() As String()
        Return Globalization.CultureInfo.InvariantCulture.DateTimeFormat.MonthNames.Take(12).ToArray()
    End Function

    ''' <summary>
    ''' Week day names from Monday to Sunday, the order of the wizards' chkday0 .. chkday6.
    ''' </summary>
    Public Function GetWeekDayNames() As String()
        Dim names() As String = Globalization.CultureInfo.InvariantCulture.DateTimeFormat.DayNames
        Return names.Skip(1).Concat(names.Take(1)).ToArray()
    End Function

    ''' <summary>
    ''' Who opens the Scan Profiles Manager: the Computers menu (ScanProfile, = 2, the value
    ''' MainForm passes), the resources report (Rsrce) or the computer picker (CMagic_Computer);
    ''' a report may apply the chosen profile, the menu only manages profiles.
    ''' </summary>
    Public Enum DialogStyle
        CMagic_Computer = 0
        Rsrce = 1
        ScanProfile = 2
    End Enum

    ''' <summary>
    ''' Opens 004's Scan Profiles Manager (Computers). Returns True when a profile was applied; its
    ''' name comes back in strProfileName, and cboProfiles, when given, is refilled with the saved
    ''' profiles and shows it.
    ''' </summary>
    Public Function InvokeScanProfileMgr(ByVal style As DialogStyle, Optional ByRef enumResult As NTFSAuditorCommon.mVariables.ScanProfileDialogResultEnum = NTFSAuditorCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultCancel, Optional ByRef cboProfiles As ComboBox = Nothing, Optional ByRef strProfileName As String = "", Optional ByRef strReportName As String = "") As Boolean
        Dim varProfileInfo As Object = Nothing
        Try
            Dim objScanProfile As New NTFSAuditorDomainScanner.ScanProfile
            objScanProfile.Initialize(NTFSAuditorCommon.mGlob.CurrentPath("", False), NTFSAuditorCommon.mGlob.CurrentPath(NTFSAuditorCommon.mVariables.ERROR_LOG_FILE_NAME, True), NTFSAuditorCommon.mVariables.PRODUCT_VERSION_NUMBER)
            objScanProfile.ProfileDialogButtons = IIf(style = DialogStyle.ScanProfile, NTFSAuditorCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleClose, NTFSAuditorCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleApplyCancel)
            enumResult = objScanProfile.ShowProfileMgrDialog(varProfileInfo)
            If enumResult = NTFSAuditorCommon.mVariables.ScanProfileDialogResultEnum.spDialogResultApply AndAlso varProfileInfo IsNot Nothing Then
                strProfileName = varProfileInfo.ProfileName
                If cboProfiles IsNot Nothing Then
                    LoadSavedProfiles(cboProfiles)
                    cboProfiles.SelectedItem = strProfileName
                End If
                Return True
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "InvokeScanProfileMgr")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Startup: the servers an earlier version kept as favourites (tblFavorites: Domain Name, Host
    ''' Name) become one scan profile "Favorites" of the selected computers (DOMAIN\HOST); the
    ''' table is then emptied, so this happens once. An empty or missing table does nothing.
    ''' </summary>
    Public Sub CreateScanProfileFromFavorites()
        Const PROFILE_NAME As String = "Favorites"
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim lstHosts As New List(Of String)
        Dim strTable As String = "tblFavorites"
        Try
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                If Not IO.File.Exists(NTFSAuditorCommon.mGlob.CurrentPath("ARKInfo.src", True)) Then Exit Sub
                objCn = CreateObject("ADODB.Connection")
                If Not NTFSAuditorCommon.mGlob.OpenConnection(objCn, NTFSAuditorCommon.mGlob.CurrentPath("ARKInfo.src", True)) Then Exit Sub
                objRs = CreateObject("ADODB.Recordset")
                If Not NTFSAuditorCommon.mGlob.OpenRecordSet(objRs, "Select [Domain Name], [Host Name] from " & strTable, objCn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then Exit Sub
            Else
                strTable = "[InfotblFavorites]"
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(objCn, "NTFSSecurityAuditor-" & My.Computer.Name) Then Exit Sub
                If Not NTFSAuditorCommon.mGlob.OpenRecordsetEx(objCn, objRs, "Select [Domain Name], [Host Name] from " & strTable) Then Exit Sub
            End If
            Do While Not objRs.EOF
                If Trim(objRs("Domain Name").Value & "") <> "" And Trim(objRs("Host Name").Value & "") <> "" Then
                    lstHosts.Add(Trim(objRs("Domain Name").Value) & "\" & Trim(objRs("Host Name").Value))
                End If
                objRs.MoveNext()
            Loop
            objRs.Close()
            If lstHosts.Count = 0 Then Exit Sub
            Dim objScanProfile As New NTFSAuditorDomainScanner.ScanProfile
            objScanProfile.Initialize(NTFSAuditorCommon.mGlob.CurrentPath("", False), NTFSAuditorCommon.mGlob.CurrentPath(NTFSAuditorCommon.mVariables.ERROR_LOG_FILE_NAME, True), NTFSAuditorCommon.mVariables.PRODUCT_VERSION_NUMBER)
            If Not objScanProfile.ScanProfileExists(PROFILE_NAME) Then
                If Not objScanProfile.CreateProfileFromComputerList(PROFILE_NAME, NTFSAuditorCommon.mVariables.ScanProfileTypeEnum.spTypeSelectedComputerList, NTFSAuditorCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, lstHosts.ToArray()) Then Exit Sub
            End If
            objCn.Execute("Delete from " & strTable, , 128)
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "CreateScanProfileFromFavorites")
        Finally
            If objCn IsNot Nothing Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(objCn)
                Else
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(objCn)
                End If
            End If
        End Try
    End Sub
End Module
End Namespace
