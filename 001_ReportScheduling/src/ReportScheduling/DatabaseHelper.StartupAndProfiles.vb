Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' Set when the report window shows a Power Search result (MainForm's search handlers);
    ''' the grid and export code read it.
    ''' </summary>
    Public IsSearchReport As Boolean
    ''' <summary>
    ''' Number of computers an evaluation copy has reported on (read at startup for an evaluation
    ''' copy, shown by the configuration windows).
    ''' </summary>
    Public giAppEvaluationComputerCount As Short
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
                    DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(cboProfiles, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))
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
            objCn.Execute("Delete from " & strTable, , adExecuteNoRecords)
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

    ''' <summary>
    ''' The evaluation copy reports on one domain only: shown when an evaluation copy asks for all
    ''' domains or for a second domain.
    ''' </summary>
    Public Sub ShowAppEvalDomainRestrictionMessage()
        MessageBox.Show("This evaluation version of NTFS Security Auditor generates reports for a single domain only.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Before print or preview: an evaluation copy says that it is one; a licensed copy shows
    ''' nothing.
    ''' </summary>
    Public Sub ShowEvalMessageForPrint()
        If NTFSAuditorCommon.mGlob.gVssEvalType = NTFSAuditorCommon.mGlob.VSSEvalType.VssEvalTypeEval Then
            MessageBox.Show("This report is printed from the evaluation version of NTFS Security Auditor.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Tip of the saved-profile info buttons: shown at ctlTarget; tells how to make a profile when
    ''' cboProfiles holds none (only the "--Select a Profile--" entry).
    ''' </summary>
    Public Sub ShowTipForUserProfile(ByVal infotip As ToolTip, ByVal cboProfiles As ComboBox, ByVal ctlTarget As IWin32Window)
        If cboProfiles.Items.Count <= 1 Then
            NTFSAuditorCommon.mGlob.ShowTip(infotip, "No Profiles found. Click Scan Profile Manager in the toolbar to create new profile", ctlTarget, "NTFS Security Auditor", ToolTipIcon.Info)
        Else
            NTFSAuditorCommon.mGlob.ShowTip(infotip, "Select a saved profile from the list.", ctlTarget, "NTFS Security Auditor", ToolTipIcon.Info)
        End If
    End Sub

    Public Sub ShowTipForComputerProfile(ByVal infotip As ToolTip, ByVal cboProfiles As ComboBox, ByVal ctlTarget As IWin32Window)
        ShowTipForUserProfile(infotip, cboProfiles, ctlTarget)
    End Sub

    ''' <summary>
    ''' Report trees show each node's ToolTipText (the report description).
    ''' </summary>
    Public Sub EnableTreeviewTooltips(ByVal tvw As TreeView)
        tvw.ShowNodeToolTips = True
    End Sub

    ''' <summary>
    ''' The inverse of GetDisplayTabNameFromInternalTabName: "System Info-X" = "SystemInfos-X",
    ''' "Registry-X" = "Registrys-X"; other names are the same inside and on screen.
    ''' </summary>
    Public Function GetInternalTabNameFromDisplayTabName(ByVal strTabName As String) As String
        Dim pos As Integer = InStr(strTabName & "", "-")
        If pos = 0 Then Return strTabName
        Select Case Mid(strTabName, 1, pos - 1)
            Case "System Info"
                Return "SystemInfos" & Mid(strTabName, pos)
            Case "Registry"
                Return "Registrys" & Mid(strTabName, pos)
        End Select
        Return strTabName
    End Function

    ''' <summary>
    ''' Reads the start-up settings of tblCustomPropertySettings (Filter store): 'Startup' (Y = show
    ''' the Startup Wizard) and 'ShowConfigPane'. True when the table was read.
    ''' </summary>
    Public Function GetStartupWizardSetting(Optional ByRef strStartup As String = "", Optional ByRef strShowConfigPane As String = "") As Boolean
        Dim rs As Object = Nothing
        Dim cnn As Object = Nothing
        Try
            If Not OpenCustomPropertySettings(cnn, rs) Then Return False
            While Not rs.EOF
                Select Case rs("Property Name").Value
                    Case "Startup"
                        strStartup = rs("Property Value").Value
                    Case "ShowConfigPane"
                        strShowConfigPane = rs("Property Value").Value
                End Select
                GetStartupWizardSetting = True
                rs.MoveNext()
            End While
        Catch ex As Exception
            GetStartupWizardSetting = False
        Finally
            CloseCustomPropertySettings(cnn, rs)
        End Try
    End Function

    ''' <summary>
    ''' Stores the Startup Wizard's "show at startup" box as 'Startup' = Y or N.
    ''' </summary>
    Public Sub SetStartupWizardVisibleSetting(ByVal blnShow As Boolean)
        Dim rs As Object = Nothing
        Dim cnn As Object = Nothing
        Try
            If Not OpenCustomPropertySettings(cnn, rs) Then Exit Sub
            While Not rs.EOF
                If rs("Property Name").Value = "Startup" Then
                    rs("Property Value").Value = IIf(blnShow, "Y", "N")
                    rs.Update()
                End If
                rs.MoveNext()
            End While
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "SetStartupWizardVisibleSetting")
        Finally
            CloseCustomPropertySettings(cnn, rs)
        End Try
    End Sub

    Private Function OpenCustomPropertySettings(ByRef cnn As Object, ByRef rs As Object) As Boolean
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            cnn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            If Not NTFSAuditorCommon.mGlob.OpenConnection(cnn, StartupHelpers.GObj_DataHandler.DbName("Filter")) Then Return False
            Return NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from tblCustomPropertySettings", cnn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
        End If
        If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cnn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) Then Return False
        Return NTFSAuditorCommon.mGlob.OpenRecordsetEx(cnn, rs, "Select * from [InfotblCustomPropertySettings]")
    End Function

    Private Sub CloseCustomPropertySettings(ByRef cnn As Object, ByRef rs As Object)
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            If rs IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            If cnn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseConnection(cnn)
        Else
            If rs IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordsetEx(rs)
            If cnn IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cnn)
        End If
    End Sub

    ''' <summary>
    ''' SQL Server settings are usable when a server is named and, without Windows authentication,
    ''' a user and a password are given (as 005's and 006's own checks, which 001 cannot reach).
    ''' </summary>
    Public Function IsValidDBInputs(ByVal Servername As String, ByVal IsWindows As Boolean, ByVal Username As String, ByVal password As String) As Boolean
        If String.IsNullOrEmpty(Servername) Then Return False
        If Not IsWindows AndAlso (String.IsNullOrEmpty(Username) OrElse String.IsNullOrEmpty(password)) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Number of computers an evaluation copy has reported on (rows of tblEvalComputerInfo in
    ''' ARKevn.dat, counted up to 3). False, and the count unchanged, when the store cannot be read.
    ''' </summary>
    Public Function GetAppEvalComputerListCount(ByRef giAppEvaluationcount As Short) As Boolean
        Dim cn As Object = CreateObject("ADODB.Connection")
        Dim rs As Object = CreateObject("ADODB.Recordset")
        Try
            If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, NTFSAuditorCommon.mGlob.CurrentPath("ARKevn.dat", True)) Then Return False
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "SELECT * FROM [tblEvalComputerInfo]", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) Then Return False
            Dim ctr As Short = 0
            While Not rs.EOF And ctr < 3
                ctr += 1S
                rs.MoveNext()
            End While
            giAppEvaluationcount = ctr
            Return True
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-DatabaseHelper", "GetAppEvalComputerListCount")
            Return False
        Finally
            NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            NTFSAuditorCommon.mGlob.CloseConnection(cn)
        End Try
    End Function
End Module
End Namespace
