' Emails report data, lists the computers in a scan profile, reads a report's stored profile
' settings, checks "domain\account" names, deletes temporary .ark database files and loads saved
' account profiles into a combo box. The two email functions share one sequence: clean the report
' name, restore the previous SMTP server and sender, build a Mailer, add header lines, show the
' email dialog, and then save the server and sender for the next call. The account-profile
' routines all create a UserProfile, give it the application path and the error-log path, and let
' it do the profile work. LoadSavedAccountProfiles is the common refresh step, and
' CreateAccountProfile calls it after adding a profile.
Imports System.IO
Imports System.IO.Path
Imports NTFSAuditorManager
Imports NTFSAuditorCommon
Imports NTFSAuditorDomainScanner
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.DirectoryServices

Namespace ReportScheduling
Partial Module DatabaseHelper
    ''' <summary>
    ''' Text of the single placeholder item that LoadSavedAccountProfiles puts in the combo box,
    ''' with value -1, when no saved account profiles are found.
    ''' </summary>
    Public Const EMPTY_PROFILE As String = "<No Profile found.>"

#Region "Form or Report functions"

    ''' <summary>
    ''' Runs strQuery into a DataSet table named "ResultTable", renames its columns, adds header
    ''' lines and shows the email dialog. It returns True only when the dialog reports
    ''' EMailStaus.Success. An empty strQuery exits at once with False, before the cursor or window
    ''' is touched. The "Nothing" default text for the domain and host marks an argument that was
    ''' not supplied.
    ''' </summary>
    Function EmailReportViewerDataEX(ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim blnRetVal As Boolean
        Dim blnResult As Boolean
        Dim shRetVal As Short
        Dim intDialogResult As Integer
        Dim rows As Integer
        Dim objADOConnection As OleDb.OleDbConnection = Nothing
        Dim objADODataAdapter As OleDb.OleDbDataAdapter = Nothing
        Dim SqlCon As SqlClient.SqlConnection = Nothing
        Dim SqlDa As SqlClient.SqlDataAdapter = Nothing
        Dim Ds1 As DataSet = Nothing
        Dim ObjMailer As Mailer
        Dim reportname As String = ""
        Dim SplitArray As String()
        Dim strSMTP As String
        Dim strSender As String

        strSMTP = String.Empty
        strSender = String.Empty
        Dim isEnterpriseEdition As Boolean = False

        Try
            ' Only the corporate evaluation type is passed to the Mailer as the enterprise
            ' edition.
            If gVssEvalType = mGlob.VSSEvalType.VssEvalTypeCorporate Then
                isEnterpriseEdition = True
            Else
                isEnterpriseEdition = False
            End If

            ' ObjFrm is late bound, so whatever is passed must expose ReportHeaderName and Handle.
            reportname = ObjFrm.ReportHeaderName

            If ISEmpty(strQuery) Then Exit Function
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Stops the form from redrawing while the query runs. The LockWindowUpdate(0) call
            ' just before the dialog lets it redraw again.
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            If isregistryreport Then
                ' Names of 50 or more characters are cut to their first 48, so a 60-character name
                ' becomes 48 characters. A 49-character name is kept as it is.
                If reportname.Length >= 50 Then
                    mGlob.WriteToLog(0, "Report name is longer than 50 characters and has been truncated", "NTFSAUDITOR-Main-mGlob", "cmdSend_Click")
                    reportname = reportname.Substring(0, 48)
                End If
            End If

            'Invaid Characters
            If reportname.Contains("/") Or reportname.Contains("\") Or reportname.Contains("|") Or reportname.Contains("<>") Or reportname.Contains("*") Or reportname.Contains("?") Or reportname.Contains(":") Or reportname.Contains("""") Then
                ' Each listed character becomes "_", so "Audit/Share:C" becomes "Audit_Share_C".
                ' "<>" is replaced only as a pair, so a lone "<" or ">" stays.
                reportname = reportname.Replace("/", "_")
                reportname = reportname.Replace("\", "_")
                reportname = reportname.Replace("|", "_")
                reportname = reportname.Replace("<>", "_")
                reportname = reportname.Replace("*", "_")
                reportname = reportname.Replace("?", "_")
                reportname = reportname.Replace(":", "_")
                reportname = reportname.Replace("""", "_")
            End If
            ' strSMTP and strSender start empty, are handed to GetPreviousSettings and then go to
            ' the Mailer. This pairs with StoreConfigSettings at the end, which saves what the
            ' user entered.
            GetPreviousSettings(strSMTP, strSender)
            ObjMailer = New Mailer("NTFS Security Auditor", NTFS_AUDITOR, "2.0", reportname, mGlob.CurrentPath("", True), mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), isEnterpriseEdition, 10, strSMTP, strSender)
            ' Permission reports always read the OLEDB database at strDBFullPath. Other reports
            ' follow the back-end setting, and the SQL branch passes an empty string to
            ' OpenSQLConnection. If the back end is neither MDB nor SQL, blnResult stays False.
            If Not IsPermissionReport Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    blnResult = DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(objADOConnection, strDBFullPath)
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    blnResult = OpenSQLConnection(SqlCon, "")
                End If
            Else
                blnResult = DomainTreeForms.DomainScanFunctions.OpenOLEDBConnection(objADOConnection, strDBFullPath)
            End If

            ' When no connection opened, Ds1 stays Nothing. The Ds1.Tables call before the dialog
            ' then raises, the Catch logs it, and the function returns False.
            If blnResult Then
                If Not IsPermissionReport Then
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        objADODataAdapter = New OleDb.OleDbDataAdapter(strQuery, objADOConnection)
                        Ds1 = New DataSet 'create dataset
                        objADODataAdapter.Fill(Ds1, "ResultTable")
                    ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        SqlDa = New SqlClient.SqlDataAdapter(strQuery, SqlCon)
                        Ds1 = New DataSet 'create dataset
                        SqlDa.Fill(Ds1, "ResultTable")
                    End If
                Else
                    objADODataAdapter = New OleDb.OleDbDataAdapter(strQuery, objADOConnection)
                    Ds1 = New DataSet 'create dataset
                    objADODataAdapter.Fill(Ds1, "ResultTable")
                End If

                ' The SQL connection is closed as soon as the fill is done. OLEDB connections stay
                ' open until the shared close after this block.
                If Not IsPermissionReport Then
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        SqlDa = Nothing
                        CloseSQLConnection(SqlCon, True)
                    End If
                End If
                'Set Field Display Name
                If Not ISEmpty(FieldDisplayName) Then

                    ' FieldDisplayName is tab-separated and its first element is skipped, so
                    ' element i renames column i-1. For example, "x<tab>Host<tab>Path" renames
                    ' columns 0 and 1 to Host and Path. Supplying more names than there are
                    ' columns raises and ends in the Catch.
                    SplitArray = FieldDisplayName.Split(vbTab)
                    For rows = 1 To SplitArray.GetLength(0) - 1
                        Ds1.Tables("ResultTable").Columns(rows - 1).ColumnName = SplitArray(rows)
                    Next
                End If
                ' ":" and "/" were already turned into "_" above, so at this point only "=" still
                ' changes, to "-". The header shows this form of the name, while the Mailer was
                ' built with the earlier form.
                reportname = reportname.Replace(":", "-")
                reportname = reportname.Replace("/", "-")
                reportname = reportname.Replace("=", "-")
                ObjMailer.AddReportHeader("Report Name", reportname)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    ObjMailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If

                'Email Reports should contain domain or system name
                If (Not String.IsNullOrEmpty(strDomainName) Or Not String.IsNullOrEmpty(strHostName)) And (Not strDomainName = "Nothing" Or Not strHostName = "Nothing") Then
                    If strDomainName <> "" Then
                        ObjMailer.AddReportHeader("Domain ", strDomainName)
                    Else
                        ObjMailer.AddReportHeader("Server ", strHostName)
                    End If
                End If
            End If
            ' Closes the OLEDB connection for MDB and permission reports. The SQL connection was
            ' closed earlier.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Or IsPermissionReport Then
                DomainTreeForms.DomainScanFunctions.CloseOLEDBConnection(objADOConnection)
            End If
            LockWindowUpdate(0)
            intDialogResult = ObjMailer.ShowEmailDialog(Ds1.Tables("ResultTable"))
            ' Only a mail sent from the dialog counts as success.
            If intDialogResult = EMailStaus.Success Then shRetVal = 1
            ' For dialog codes 2 or 0, when a sender address was entered, the SMTP server and
            ' sender are stored so that the next GetPreviousSettings call can restore them.
            If (intDialogResult = 2 Or intDialogResult = 0) AndAlso Not String.IsNullOrEmpty(ObjMailer.FromAddress) Then
                StoreConfigSettings(ObjMailer.SMTPServerName, ObjMailer.FromAddress)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "EmailReportViewerDataEx")
            shRetVal = 0
        Finally
            ObjMailer = Nothing
            ' The result depends only on shRetVal, which is set to 1 only by a successful send.
            ' Early exits and caught errors therefore give False.
            blnRetVal = (shRetVal <> 0)
            Ds1 = Nothing
        End Try
        Return blnRetVal

    End Function

    ''' <summary>
    ''' Follows the same naming, header and dialog steps as EmailReportViewerDataEX, but takes a
    ''' DataTable that has already been built. It opens no database connection and renames no
    ''' columns. It returns True only when the dialog reports EMailStaus.Success.
    ''' </summary>
    Function EmailReportViewerDataEXForPermissionData(ByVal ObjFrm As Object, ByVal DtResultTable As DataTable, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim blnRetVal As Boolean
        Dim blnResult As Boolean
        Dim shRetVal As Short
        Dim intDialogResult As Integer
        Dim ObjMailer As Mailer
        Dim reportname As String = ""
        Dim strSMTP As String
        Dim strSender As String

        strSMTP = String.Empty
        strSender = String.Empty
        Dim isEnterpriseEdition As Boolean = False

        Try
            If gVssEvalType = mGlob.VSSEvalType.VssEvalTypeCorporate Then
                isEnterpriseEdition = True
            Else
                isEnterpriseEdition = False
            End If

            reportname = ObjFrm.ReportHeaderName
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            If isregistryreport Then
                If reportname.Length >= 50 Then
                    mGlob.WriteToLog(0, "Report name is longer than 50 characters and has been truncated", "NTFSAUDITOR-Main-mGlob", "cmdSend_Click")
                    reportname = reportname.Substring(0, 48)
                End If
            End If

            'Invaid Characters
            If reportname.Contains("/") Or reportname.Contains("\") Or reportname.Contains("|") Or reportname.Contains("<>") Or reportname.Contains("*") Or reportname.Contains("?") Or reportname.Contains(":") Or reportname.Contains("""") Then
                reportname = reportname.Replace("/", "_")
                reportname = reportname.Replace("\", "_")
                reportname = reportname.Replace("|", "_")
                reportname = reportname.Replace("<>", "_")
                reportname = reportname.Replace("*", "_")
                reportname = reportname.Replace("?", "_")
                reportname = reportname.Replace(":", "_")
                reportname = reportname.Replace("""", "_")
            End If

            GetPreviousSettings(strSMTP, strSender)

            ObjMailer = New Mailer("NTFS Security Auditor", NTFS_AUDITOR, "2.0", reportname, mGlob.CurrentPath("", True), mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), isEnterpriseEdition, 10, strSMTP, strSender)


            ' blnResult is fixed to True here because no connection is opened, so the header block
            ' always runs.
            blnResult = True

            If blnResult Then


                reportname = reportname.Replace(":", "-")
                reportname = reportname.Replace("/", "-")
                reportname = reportname.Replace("=", "-")
                ObjMailer.AddReportHeader("Report Name", reportname)

                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    ObjMailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If

                'Email Reports should contain domain or system name
                If (Not String.IsNullOrEmpty(strDomainName) Or Not String.IsNullOrEmpty(strHostName)) And (Not strDomainName = "Nothing" Or Not strHostName = "Nothing") Then
                    If strDomainName <> "" Then
                        ObjMailer.AddReportHeader("Domain ", strDomainName)
                    Else
                        ObjMailer.AddReportHeader("Server ", strHostName)
                    End If
                End If
            End If

            LockWindowUpdate(0)
            ' The caller's DtResultTable goes straight to the dialog without being copied or
            ' changed.
            intDialogResult = ObjMailer.ShowEmailDialog(DtResultTable)
            ' Only a mail sent from the dialog counts as success.
            If intDialogResult = EMailStaus.Success Then shRetVal = 1
            If (intDialogResult = 2 Or intDialogResult = 0) AndAlso Not String.IsNullOrEmpty(ObjMailer.FromAddress) Then
                StoreConfigSettings(ObjMailer.SMTPServerName, ObjMailer.FromAddress)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "EmailReportViewerDataExForPermissionData")
            shRetVal = 0
        Finally
            ObjMailer = Nothing
            blnRetVal = (shRetVal <> 0)
        End Try
        Return blnRetVal

    End Function

#End Region

#Region "Get Computername List view functions"

    ''' <summary>
    ''' Retrieves the list of hosts under all domains in a profile
    ''' </summary>
    ''' <param name="profilename"></param>
    ''' <param name="computerlist"></param>
    ''' <remarks></remarks>
    Sub GetComputerListView(ByVal profilename As String, ByRef computerlist As List(Of String))
        ' Starts by clearing computerlist, then asks for the profile's domains and, for each
        ' domain, its hosts. Each host is added once, using a case-sensitive Contains check. For
        ' example, domain A with hosts H1 and H2 plus domain B with hosts H2 and H3 gives H1, H2,
        ' H3. If an error occurs, it is logged and the list keeps whatever was gathered before it.
        Dim strDomain As New Object
        Dim hostsettings As New Object
        Try
            computerlist.Clear()
            ' The profile's domains are read into strDomain. The host settings are fetched as well
            ' but are not used below.
            If (DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(profilename, strDomain, hostsettings, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) = True) Then
                If Not strDomain Is Nothing Then
                    For Each domaininput As Object In strDomain
                        Dim locHostList As New Object
                        Dim locShowComp As New Object
                        DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(profilename, domaininput, locHostList, locShowComp, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                        For Each hostname As String In locHostList
                            If Not computerlist.Contains(hostname) Then
                                computerlist.Add(hostname)
                            End If
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetComputerListView")
        End Try
    End Sub

#End Region

#Region "Available Report Profiles"

    ''' <summary>
    ''' Reads the step-2 row for the report, and for the task when one is given, from
    ''' tblReportHostInputSettings. The row comes from the TempScheduleInfo database when the call
    ''' comes from a schedule, or from the Schedule database otherwise. It returns Host Input Option
    ''' as a Short and passes Profile Name and Profile Type back by reference. With no row, or on an
    ''' error, it returns 0 and both outputs are Nothing.
    ''' </summary>
    Function GetReportHostInputOption_UserScanProfile(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum) As Short
        On Error GoTo ErrorHandler
        Dim objConnection As Object 'connection object
        Dim rsReportSettings As Object 'recordset object
        Dim strConnectionString As String
        Dim strCriteria As String
        Dim strTable As String

        objConnection = Nothing
        rsReportSettings = Nothing
        ' The outputs are reset first, so a missing row or a failure never leaves the caller's
        ' previous values in place.
        strProfileName = Nothing
        ProfileType = Nothing

        If blnFromSchedule = True Then
            strConnectionString = GObj_DataHandler.DbName("TempScheduleInfo")
        Else
            strConnectionString = GObj_DataHandler.DbName("Schedule")
        End If

        strTable = "[tblReportHostInputSettings]"
        ' Values are embedded through Quotes rather than passed as parameters. Leaving out
        ' strTaskName matches the report's step-2 rows for every task.
        strCriteria = " WHERE [Report Name] = " & Quotes(strReportName) & " and [StepNumber]=2"
        If Not ISEmpty(strTaskName) Then
            strCriteria = strCriteria & " And [TaskName] = " & Quotes(strTaskName)
        End If
        objConnection = CreateObject("ADODB.Connection")
        GetReportHostInputOption_UserScanProfile = 0
        If OpenConnection(objConnection, strConnectionString) = True Then
            rsReportSettings = CreateObject("ADODB.Recordset")
            If OpenRecordSet(rsReportSettings, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTable & strCriteria, objConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                ' Only the first row of the forward-only, read-only recordset is used. Any further
                ' rows are ignored.
                If rsReportSettings.EOF = False Then
                    GetReportHostInputOption_UserScanProfile = CShort(rsReportSettings("Host Input Option").Value)
                    strProfileName = rsReportSettings("Profile Name").Value
                    ProfileType = rsReportSettings("Profile Type").Value
                End If
                CloseRecordset(rsReportSettings, True)
            End If
            CloseConnection(objConnection)
        End If
' Quit is reached from both the normal path and the error path, so a recordset or connection
' opened before an error is still closed.
Quit:
        GetReportHostInputOption_UserScanProfile = GetReportHostInputOption_UserScanProfile
        CloseRecordset(rsReportSettings, True)
        CloseConnection(objConnection)
        Exit Function
ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportHostInputOption_UserScanProfile")
        ' Resume Quit leaves the error state and runs the shared cleanup, keeping the return value
        ' set before the error, which is 0 unless the read had already finished.
        Resume Quit
    End Function

#End Region

    ''' <summary>
    ''' Accepts only "domain\account" form, with exactly one backslash that is neither first nor
    ''' last. There may be no space next to the backslash, the account may not be ".", none of the
    ''' characters checked by HasInvalidAccountNameChars may appear, and the domain part must differ
    ''' from the account part. For example, "CORP\alice" passes, while "\alice", "CORP \alice",
    ''' "CORP\." and "CORP\CORP" fail. Surrounding spaces are trimmed first.
    ''' </summary>
    Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean
        Dim blnisvalid As Boolean
        Dim strDomainName As String
        Dim strAccount As String
        Dim intIndex As Int16
        Try
            blnisvalid = False
            Dim strUserName As String = Trim(strAccountName)
            ' intIndex is Int16, so a backslash found past position 32767 overflows. The Catch
            ' then logs the error and the result is False.
            intIndex = strUserName.IndexOf("\")
            If Not String.IsNullOrEmpty(strUserName) Then

                ' IndexOf returns -1 when there is no backslash, so this also rejects names
                ' without a domain part.
                If (intIndex > 0) AndAlso (intIndex <> strUserName.Length - 1) Then
                    strDomainName = strUserName.Substring(0, intIndex)
                    strAccount = strUserName.Substring(intIndex + 1)
                    If Not strDomainName.EndsWith(Space(1)) AndAlso Not strAccount.StartsWith(Space(1)) Then
                        strAccount = Trim(strDomainName) & "\" & Trim(strAccount)
                        ' IndexOf equal to LastIndexOf means there is exactly one backslash.
                        ' "A\B\C" is rejected here.
                        If strAccount.IndexOf("\") = strAccount.LastIndexOf("\") Then
                            If Not strAccount.Substring(strAccount.IndexOf("\") + 1) = "." Then
                                If Not HasInvalidAccountNameChars(strAccount) Then
                                    ' Compares the text before the backslash with the text after
                                    ' it, so names like "SRV01\SRV01", where domain and account
                                    ' are identical, are rejected.
                                    If (Mid(strAccount, 1, InStr(1, strAccount, "\") - 1) <> Mid(strAccount, InStrRev(strAccount, "\") + 1)) Then
                                        blnisvalid = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as the Int16 overflow above, yields False instead of reaching
            ' the caller.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "IsValidAccountName")
            blnisvalid = False
        Finally
            IsValidAccountName = blnisvalid
        End Try
    End Function
    ''' <summary>
    ''' Verifies if invalid characters are present in account name
    ''' </summary>
    ''' <param name="strAccountName">Account name</param>
    ''' <returns>boolean</returns>
    ''' <remarks>returns true if invalid characeters present</remarks>
    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        Dim blnIsValid As Boolean
        Try
            blnIsValid = False
            If strAccountName.IndexOfAny(New Char() {"/", """", "[", "]", ":", "|", "<", ">", "+", "=", ";", ",", "?", "*", "@"}) = -1 Then
                blnIsValid = False
                GoTo Fin
            Else
                blnIsValid = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "HasInvalidAccountNameChars")
        End Try
Fin:
        HasInvalidAccountNameChars = blnIsValid
        Exit Function
    End Function
    Public Sub DeleteAllTempDBsInAppPath(ByVal strAppPath As String)
        Dim asyncdeletedb As Boolean
        Try
            ' All .ark files are listed before the branch, but only the ReuseEnumeration branch
            ' uses this list.
            Dim files() As String = Directory.GetFiles(strAppPath, "*.ark")
            If My.Settings.ReuseEnumeration = True Then
                Dim strEnumDb As String = ""
                ' When no global DataHandler exists, a temporary one is created for strAppPath
                ' only to look up the enumerator database name. asyncdeletedb then clears it again
                ' after the loop.
                If GObj_DataHandler Is Nothing Then
                    GObj_DataHandler = New DataHandler
                    GObj_DataHandler.GStr_Path = strAppPath
                    asyncdeletedb = True
                End If
                strEnumDb = GObj_DataHandler.DbName("Enumerator")
                For Each strFileName As String In files
                    ' The file whose name matches the enumerator database is kept so it can be
                    ' reused. The comparison is case-insensitive and uses the invariant culture,
                    ' so "ENUM.ark" matches "enum.ark".
                    If String.Compare(GetFileName(strEnumDb), GetFileName(strFileName), True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                        Continue For
                    End If
                    ' A file that cannot be deleted raises, which ends the loop. Later files are
                    ' left in place and the error is logged.
                    Kill(strFileName)
                Next
                If asyncdeletedb = True Then
                    GObj_DataHandler = Nothing
                End If
            Else
                Dim strAppPathDir As String = ""
                ' This branch deletes by wildcard in the folder that mGlob.CurrentPath returns,
                ' not in strAppPath. It raises, and the error is logged, when no .ark file
                ' matches.
                Kill(mGlob.CurrentPath(strAppPathDir, False) & "\" & "*.ark")
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSAUDITOR-Main-mGlob", "DeleteAllTempDBsInAppPath")
        End Try
    End Sub

    Public Sub ShowAccountProfileMgr()
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "ShowAccountProfileMgr")
        End Try
    End Sub

    ''' <summary>
    ''' Fills lstAccountProfiles through UserProfile.GetSavedUserProfile after clearing it. It
    ''' returns True only when at least one profile was found, and False on an error.
    ''' </summary>
    Public Function GetSavedAccountProfiles(ByRef lstAccountProfiles As List(Of String)) As Boolean
        Dim blnresults As Boolean = False
        Dim ObjAcProfile As New UserProfile
        Try
            lstAccountProfiles.Clear()
            ObjAcProfile.AppPath = mGlob.CurrentPath("", False)
            ObjAcProfile.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            ObjAcProfile.GetSavedUserProfile(lstAccountProfiles)

            If lstAccountProfiles.Count > 0 Then
                blnresults = True
            Else
                blnresults = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSavedAccountProfiles")
        Finally
            GetSavedAccountProfiles = blnresults

        End Try
    End Function

    ''' <summary>
    ''' Builds the combo box in two layouts. With saved profiles, the "--Select a Profile--" item
    ''' with value -1 comes first, followed by each profile name as a plain string. With none, it
    ''' holds only the EMPTY_PROFILE item. The Finally then selects index 0, so callers must treat
    ''' index 0, or a ListBoxItem valued -1, as "no profile chosen".
    ''' </summary>
    Public Sub LoadSavedAccountProfiles(ByRef objComboBox As ComboBox)
        Dim lstProfiles As New List(Of String)
        Cursor.Current = Cursors.WaitCursor
        Try
            objComboBox.Items.Clear()
            If GetSavedAccountProfiles(lstProfiles) = True Then
                objComboBox.Items.Add(New ListBoxItem("--Select a Profile--", -1))
                If lstProfiles.Count > 0 Then
                    For Each Profile As String In lstProfiles
                        objComboBox.Items.Add(Profile)
                    Next
                End If
            Else
                objComboBox.Items.Add(New ListBoxItem(EMPTY_PROFILE, -1))
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "LoadSavedAccountProfiles")
        Finally
            If objComboBox.Items.Count > 0 Then
                objComboBox.SelectedIndex = 0
            End If
            Cursor.Current = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' After UserProfile.CreateNewAccountProfile runs with strLabel, the combo is reloaded. If
    ''' strLabel then names an entry, that entry is selected. FindStringExact ignores case, and when
    ''' no label matches, the placeholder at index 0 stays selected.
    ''' </summary>
    Public Sub CreateAccountProfile(ByVal objCombo As ComboBox)
        Dim objUserProfile As UserProfile
        Dim strLabel As String = String.Empty
        Dim lngComboIndex As Long
        Try
            objUserProfile = New UserProfile
            objUserProfile.AppPath = mGlob.CurrentPath("", False)
            objUserProfile.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            objUserProfile.CreateNewAccountProfile(strLabel)
            objUserProfile = Nothing
            LoadSavedAccountProfiles(objCombo)
            If objCombo.Items.Count > 0 AndAlso Not String.IsNullOrEmpty(strLabel) Then
                lngComboIndex = objCombo.FindStringExact(strLabel)
                If lngComboIndex >= 0 Then
                    objCombo.SelectedIndex = lngComboIndex
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "CreateAccountProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Has no declared return type, so the Boolean is returned as an Object. It is True only when
    ''' the named profile exists and UserProfile.EditExistingProfile reports success. A missing
    ''' profile or an error gives False.
    ''' </summary>
    Public Function EditAccountProfile(ByVal StrProfileName As String)
        Dim blnreturn As Boolean = False
        Dim objUserProfile As UserProfile
        Try
            objUserProfile = New UserProfile
            objUserProfile.AppPath = mGlob.CurrentPath("", False)
            objUserProfile.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            If IsSavedProfileExists(StrProfileName) Then
                If objUserProfile.EditExistingProfile(StrProfileName) Then
                    blnreturn = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "EditAccountProfile")
        End Try
        EditAccountProfile = blnreturn
    End Function

End Module
End Namespace
