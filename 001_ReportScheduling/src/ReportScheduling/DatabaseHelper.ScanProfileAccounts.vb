' Helpers for scan profiles and reports: they check whether a saved profile exists, count table
' rows, load a profile's saved accounts, write a list view's accounts into an accounts-list table
' for a report, search a grid, validate profile names, build a domain\computer list and store two
' settings. Most database methods read ADConnectionManager.BackEndDatabase on each call to choose
' between two paths: ADODB objects opened with OpenConnection for MDB, or OpenDBConnectionEx and
' the Ex close helpers for SQL. IsSavedProfileExists depends on GetRecordCount, and SearchData
' resets the grid through ClearGridBackColor before searching. Most failures are written to the
' log with WriteToLog and turned into a default result; SaveAccountsListForScanProfile is the one
' method that raises the error again.
Imports NTFSAuditorCommon
Imports NTFSAuditorDomainScanner

Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' SetEnumerationSetting passes SQL_DATABASE or MDB_DATABASE as the back-end choice, and writes
    ''' the settings to this file inside the Settings folder.
    ''' </summary>
    Public Const SQL_SERVER_SETTINGS As String = "SQLServerDetails.xml"
    Public Const SQL_DATABASE As String = "SQL"
    Public Const MDB_DATABASE As String = "MDB"
    ''' <summary>
    ''' Used only on the MDB path of IsSavedProfileExists, as the file that holds saved profiles.
    ''' </summary>
    Public Const ENTERPRISE_USER_PROFILE_DATABASE As String = "SavedUserProfile.dat"

    Private Function IsSavedProfileExists(ByVal strProfileName As String) As Boolean
        Dim blnResult As Boolean = False
        Dim strCondition As String = String.Empty
        Dim strDatabase As String = String.Empty

        Try
            ' On MDB the lookup goes to the saved-profile file; on SQL it goes to a database named
            ' "NTFSSecurityAuditor-" plus the machine name, e.g. "NTFSSecurityAuditor-PC1". Any
            ' other option leaves strDatabase empty.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                strDatabase = CurrentPath(ENTERPRISE_USER_PROFILE_DATABASE, True)
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                strDatabase = "NTFSSecurityAuditor-" & My.Computer.Name
            End If
            strCondition = "[Profile Name]=" & Quotes(strProfileName)
            ' A count of zero means no row matches the name; any other count gives True. An
            ' exception is logged and leaves the result False.
            If GetRecordCount("[SCPRUSERtblUserSavedProfiles]", strDatabase, strCondition) = 0 Then
                blnResult = False
            Else
                blnResult = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "IsSavedAccountProfileExists")
        End Try

        IsSavedProfileExists = blnResult
    End Function
    ''' <summary>
    ''' Returns the number of rows in strTableName that match strCondition, or -1 when a step raises
    ''' an error. It returns 0 when the back end is neither MDB nor SQL, or when the connection does
    ''' not open.
    ''' </summary>
    Public Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, ByVal strCondition As String) As Integer
        On Error GoTo ErrHandler
        Dim cnDB As Object
        Dim rsTemp As Object
        Dim blnError As Boolean
        Dim blnOpen As Boolean
        Dim i As Integer
        cnDB = Nothing
        rsTemp = Nothing
        blnError = False
        blnOpen = False
        i = 0
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            cnDB = CreateObject("ADODB.Connection")
            rsTemp = CreateObject("ADODB.RecordSet")
            ' blnError holds the result of the open call, and the count query runs only when it is
            ' True.
            blnError = OpenConnection(cnDB, strDatabase)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            blnError = OpenDBConnectionEx(cnDB, strDatabase)
        End If
        If blnError Then
            rsTemp = CreateObject("ADODB.RecordSet")
            ' An empty strCondition drops the Where clause, so the whole table is counted;
            ' otherwise the query reads "... from [T] Where [Profile Name]=...".
            rsTemp = cnDB.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
            If Not rsTemp Is Nothing Then
                If rsTemp.State Then
                    If Not rsTemp.EOF Then
                        i = rsTemp("Field1").Value
                    End If
                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        Call CloseRecordset(rsTemp, True)
                    Else
                        Call CloseRecordsetEx(rsTemp)
                    End If
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(cnDB)
            Else
                CloseDBConnectionEx(cnDB)
            End If
        End If
' Control reaches this cleanup on the normal path and again through ErrHandler's Resume, so the
' return value is set from i in both cases, which is -1 after an error.
Ender:
        GetRecordCount = i
        If Not cnDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call CloseConnection(cnDB)
            Else
                Call CloseDBConnectionEx(cnDB)
            End If
        End If
        If Not cnDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call CloseRecordset(rsTemp, True)
            Else
                Call CloseRecordsetEx(rsTemp)
            End If
        End If
        Exit Function
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetRecordCount")
        i = -1
        Resume Ender
    End Function
    ''' <summary>
    ''' Fills dctUserAccount by reference through a UserProfile object. The object is given the
    ''' application path and the error log file before GetProfileDetails runs. The method returns
    ''' True only when GetProfileDetails reports success; an exception is logged and gives False.
    ''' </summary>
    Public Function GetSavedUserAccounts(ByVal ProfileName As String, ByRef dctUserAccount As Dictionary(Of String, List(Of String))) As Boolean
        Dim blnResult As Boolean = False
        Dim UserProfileManager As New UserProfile
        Try
            UserProfileManager.AppPath = CurrentPath("", False)
            UserProfileManager.ErrorLogFileName = CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)
            If UserProfileManager.GetProfileDetails(ProfileName, dctUserAccount) Then
                blnResult = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetSavedUserAccounts")
        End Try

        GetSavedUserAccounts = blnResult
    End Function
    ''' <summary>
    ''' Writes one row to tblAccountsList for each list view item, tagged with strReportID. This
    ''' method always uses the MDB helpers and does not check BackEndDatabase.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfile(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' A failing step stops the save, closes the recordset and connection, and is raised to
        ' the caller.
        On Error GoTo ErrHandler
        Dim x As Short
        Dim cnDB As Object
        Dim rsTemp As Object

        cnDB = Nothing
        rsTemp = Nothing

        ' Zap runs with the same ReportID condition before any new rows are added.
        Call Zap("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))

        cnDB = CreateObject("ADODB.Connection")

        If OpenConnection(cnDB, strDBName) Then
            rsTemp = CreateObject("ADODB.Recordset")
            ' The condition "where 1=2" opens a recordset that has the table's columns but no
            ' rows, so AddNew can append rows without loading the existing ones.
            If OpenRecordSet(rsTemp, "Select * from [tblAccountsList] where 1=2", cnDB, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then
                For x = 0 To objListView.Items.Count - 1
                    rsTemp.AddNew()

                    ' TaskName is written only when ISEmpty does not report the trimmed name as
                    ' empty; otherwise the field keeps its default.
                    If Not ISEmpty(Trim(strTaskName)) Then
                        rsTemp("TaskName").Value = strTaskName
                    End If
                    Dim objtag As String = String.Empty
                    ' The server name is read from the Tag of the second column, not from the
                    ' item's own Tag. An account typed in has no second column and no server.
                    If objListView.Items(x).SubItems.Count > 1 Then objtag = objListView.Items(x).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(objtag) Then
                        ' A leading "\\" is removed, so "\\SRV01" is stored as "SRV01". An empty
                        ' tag is still written, as an empty ServerName.
                        If objtag.StartsWith("\\") Then
                            objtag = objtag.Remove(0, 2)
                        End If
                    End If
                    rsTemp("ServerName").Value = objtag
                    rsTemp("Account Name").Value = objListView.Items(x).Text
                    rsTemp("ReportID").Value = strReportID

                    rsTemp.Update()
                Next
                Call CloseRecordset(rsTemp, True)
            End If
            Call CloseConnection(cnDB)
        End If
        Exit Sub
ErrHandler:
        ' The exception is taken from Err before the log and close calls run, so the one raised
        ' again is the failure that sent control here.
        Dim exSave As Exception = Err.GetException()
        WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "SaveAccountsListForScanProfile")
        Call CloseRecordset(rsTemp, True)
        Call CloseConnection(cnDB)
        Throw exSave
    End Sub

    ''' <summary>
    ''' Does the same work as SaveAccountsListForScanProfile, but follows the back-end setting.
    ''' Errors are logged and not raised again, and the Finally block releases the recordset and
    ''' connection on every path.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfilePowerExport(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim x As Short
        Dim cnDB As Object
        Dim rsTemp As Object

        cnDB = Nothing
        rsTemp = Nothing
        Dim blnError As Boolean = False
        Dim blnOpen As Boolean = False

        Try

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call Zap("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))
                cnDB = CreateObject("ADODB.Connection")
                blnError = OpenConnection(cnDB, strDBName)

            Else
                ' On SQL, the table name has strResName put in front of it inside the brackets,
                ' e.g. "R1" gives "[R1tblAccountsList]"; both the clearing step and the
                ' empty-recordset query use that name.
                ZapSQLTable("[" & strResName & "tblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))
                blnError = OpenDBConnectionEx(cnDB, strDBName)

            End If

            If blnError Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    rsTemp = CreateObject("ADODB.Recordset")
                    blnOpen = OpenRecordSet(rsTemp, "Select * from [tblAccountsList] where 1=2", cnDB, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic)
                Else

                    blnOpen = mGlob.OpenRecordsetEx(cnDB, rsTemp, "Select * from [" & strResName & "tblAccountsList] where 1=2")

                End If

                If blnOpen Then

                    For x = 0 To objListView.Items.Count - 1
                        rsTemp.AddNew()

                        If Not ISEmpty(Trim(strTaskName)) Then
                            rsTemp("TaskName").Value = strTaskName
                        End If
                        ' The server name here comes from the item's own Tag, not from a subitem
                        ' as in SaveAccountsListForScanProfile.
                        Dim strServerName As String = CType(objListView.Items(x).Tag, String)
                        If Not String.IsNullOrEmpty(strServerName) Then
                            If strServerName.StartsWith("\\") Then
                                strServerName = strServerName.Remove(0, 2)
                            End If
                        End If
                        ' Unlike the other save method, ServerName is left unset when no server
                        ' name is present.
                        If Not String.IsNullOrEmpty(strServerName) Then
                            rsTemp("ServerName").Value = strServerName
                        End If
                        rsTemp("Account Name").Value = objListView.Items(x).Text
                        rsTemp("ReportID").Value = strReportID

                        rsTemp.Update()
                    Next

                    If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        Call CloseRecordset(rsTemp, True)
                    Else

                        Call CloseRecordsetEx(rsTemp)

                    End If

                End If

                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    Call CloseConnection(cnDB)
                Else

                    Call CloseDBConnectionEx(cnDB)

                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "SaveAccountsListForScanProfilePowerExport")
        Finally
            CloseRecordsetAndConnection(rsTemp, cnDB)
        End Try

    End Sub

    ''' <summary>
    ''' Sets every cell of every row to a white background.
    ''' </summary>
    Private Function ClearGridBackColor(ByVal grdTest As DataGridView) As Boolean
        Try
            Dim intRow, intCol As Integer
            For intRow = 0 To grdTest.Rows.Count - 1
                For intCol = 0 To grdTest.Columns.Count - 1
                    grdTest.Rows(intRow).Cells(intCol).Style.BackColor = Color.White
                Next
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "SetDefault")

        End Try
    End Function

    Public Sub SearchData(ByVal SearchKey As String, ByVal dgGrid As DataGridView)
        Try
            Dim SearchResult As New NTFSAuditorDomainScanner.FindData
            ' An empty or null key skips both the reset and the search, so the grid keeps its
            ' current colours.
            If Not String.IsNullOrEmpty(SearchKey) Then
                ClearGridBackColor(dgGrid)
                SearchResult.FindDataInReport(dgGrid, SearchKey)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "SearchData")
        End Try
    End Sub
    ''' <summary>
    ''' To Validate Profile Name validation
    ''' </summary>
    ''' <param name="strAccountName">Account Name</param>
    ''' <param name="itemtocheck">itemtocheck</param>
    ''' <returns>returns the status</returns>
    ''' <remarks></remarks>
    Public Function IsValidProfileName(ByVal strAccountName As String, ByVal itemtocheck As String) As Boolean
        ' The code treats itemtocheck as one character, because each split and comparison steps
        ' exactly one position past it. Example with "\": "abc\def" passes every test and gives
        ' True. "abc\abc" fails because the two sides are equal, "\abc" fails because index 0 is
        ' not accepted, "abc \def" fails because of the space before the separator, and "abc\."
        ' fails because of the check on ".".
        Try
            Dim blnResult As Boolean = False

            Dim strFirst As String
            Dim strLast As String

            Dim strInput As String = Trim(strAccountName)
            Dim index As Short = strInput.IndexOf(itemtocheck)

            ' index > 0 rejects both a separator in first position and a missing separator (-1).
            ' The length test rejects a separator in last position.
            If Not String.IsNullOrEmpty(strInput) AndAlso index > 0 AndAlso index <> strInput.Length - 1 Then

                strFirst = strInput.Substring(0, index)
                strLast = strInput.Substring(index + 1)
                If Not strFirst.EndsWith(Space(1)) AndAlso Not strLast.StartsWith(Space(1)) Then
                    strInput = Trim(strFirst) & itemtocheck & Trim(strLast)
                    ' The separator may appear only once, since its first and last positions must
                    ' match, and the text after it must not be exactly ".".
                    If (strInput.IndexOf(itemtocheck) = strInput.LastIndexOf(itemtocheck)) AndAlso (strInput.Substring(strInput.IndexOf(itemtocheck) + 1) <> ".") Then
                        If Not HasInvalidProfileNameChars(strInput) Then
                            ' The parts before and after the separator must differ.
                            If Mid(strInput, 1, InStr(1, strInput, itemtocheck) - 1) <> Mid(strInput, InStrRev(strInput, itemtocheck) + 1) Then
                                blnResult = True
                            End If
                        End If
                    End If
                End If
            End If
            IsValidProfileName = blnResult
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "IsValidProfileName")
            IsValidProfileName = False
        Finally

        End Try

    End Function


    ''' <summary>
    ''' To check whether account name is valid or not.
    ''' </summary>
    ''' <param name="strAccountName">Account Name</param>
    ''' <returns>returns Invalid Character status</returns>
    ''' <remarks></remarks>
    Public Function HasInvalidProfileNameChars(ByVal strAccountName As String) As Boolean
        Try
            Dim blnResult As Boolean = False
            ' Returns True as soon as any of the listed characters appears. A Nothing argument
            ' makes IndexOfAny throw, and the Catch then lets the function return its default,
            ' False.
            If strAccountName.IndexOfAny(New Char() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c}) = -1 Then
                blnResult = False
            Else
                blnResult = True
            End If
            Return blnResult
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "HasInvalidProfileNameChars")
        End Try
    End Function

    ''' <summary>
    ''' To Get Domian with its list View.
    ''' </summary>
    ''' <param name="profilename">profile Name</param>
    ''' <param name="computerlist">computer List</param>
    ''' <remarks></remarks>
    Public Sub GetDomianwithComputerListView(ByVal profilename As String, ByRef computerlist As List(Of String))
        Dim DomainList As New Object
        Dim computerlstview As New Object
        Try
            ' The list is cleared first, so each call replaces its contents. On an exception,
            ' entries added before the failure remain in the list.
            computerlist.Clear()
            If DomainTreeForms.DomainScanFunctions.GetDomainListForScanProfile(profilename, DomainList, computerlstview, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True)) Then
                If DomainList IsNot Nothing Then
                    For Each objDomain As Object In DomainList
                        Dim comlist As New Object
                        Dim comOU As New Object
                        ' Each computer of each domain is joined as "domain\computer", e.g. "CORP"
                        ' and "PC1" give "CORP\PC1". The Contains check keeps each pair only once
                        ' even when a computer is reported more than once.
                        DomainTreeForms.DomainScanFunctions.GetComputerListForScanProfile(profilename, CType(objDomain, String), comlist, comOU, NTFSAuditorCommon.mGlob.CurrentPathNew("", True), NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))

                        For Each cmlist As String In comlist
                            If Not computerlist.Contains(CType(objDomain & "\" & cmlist, String)) Then
                                computerlist.Add(CType(objDomain & "\" & cmlist, String))
                            End If
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-mGlob", "GetDomianComputerListView")
        End Try
    End Sub

    ''' <summary>
    ''' Writes blnActionPaneAlertSetting into the ShowConfigPane row of tblCustomPropertySettings in
    ''' the "Filter" database. On SQL, GetTableResName("Filter") is put in front of the table name,
    ''' as the save methods do with strResName.
    ''' </summary>
    Public Sub SetConfigPaneVisibleSetting(ByRef blnActionPaneAlertSetting As Boolean)
        Dim cnDB As Object
        Dim rsTemp As Object

        cnDB = Nothing
        rsTemp = Nothing

        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cnDB = CreateObject("ADODB.Connection")
                rsTemp = CreateObject("ADODB.Recordset")

                If OpenConnection(cnDB, StartupHelpers.GObj_DataHandler.DbName("Filter")) Then
                    ' The setting is stored as "Y" or "N".
                    cnDB.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnActionPaneAlertSetting, "Y", "N") & "' WHERE [Property Name] = 'ShowConfigPane'", , adExecuteNoRecords)
                    Call CloseConnection(cnDB)
                End If
            Else
                If OpenDBConnectionEx(cnDB, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) Then
                    cnDB.Execute("Update [" & StartupHelpers.GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings" & "] set [Property Value] = '" & IIf(blnActionPaneAlertSetting, "Y", "N") & "' WHERE [Property Name] = 'ShowConfigPane'", , adExecuteNoRecords)
                    Call CloseDBConnectionEx(cnDB)
                End If

            End If

            Exit Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "SetConfigPaneVisibleSetting")
        Finally
            ' The Finally block runs after the successful path and after a logged error alike.
            Call CloseRecordset(rsTemp, True)
            Call CloseConnection(cnDB)
        End Try
    End Sub

    Public Sub SetEnumerationSetting()
        Dim cnDB As Object
        Dim rsTemp As Object

        cnDB = Nothing
        rsTemp = Nothing

        Try

            ' Passes the settings file path (Settings\SQLServerDetails.xml), the text "MDB" or
            ' "SQL" for the current back end, True only for Windows authentication, and the
            ' server, user name and enumeration mode from ADConnectionManager.
            CheckandCreateDatabaseSettings(System.IO.Path.Combine(CurrentPath("Settings", True), SQL_SERVER_SETTINGS), IIf(ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, MDB_DATABASE, SQL_DATABASE), IIf(ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerName, _
                                ADConnectionManager.SQLServerUserName, ADConnectionManager.EnumerationMode)

            Exit Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "SetEnumerationSetting")
        Finally
            ' Both objects are still Nothing at this point, because the Try block only calls
            ' CheckandCreateDatabaseSettings; the close calls follow the back-end choice in the
            ' same way as the other methods.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call CloseRecordset(rsTemp, True)
            Else
                Call CloseRecordsetEx(rsTemp)
            End If

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call CloseConnection(cnDB)
            Else
                Call CloseDBConnectionEx(cnDB)
            End If

        End Try
    End Sub


End Module
End Namespace
