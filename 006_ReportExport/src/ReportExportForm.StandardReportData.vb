' Runs a scheduled standard report for a scan profile. It makes sure the schedule table exists,
' walks each domain captured in the profile, and stores that domain's computer list in the profile
' computer list table when it is not already there. It then hands the domain to one of two
' collectors: CollectAndExportReport builds one report for the whole domain (or for a
' "domain\host" value), and CollectAndExportDatabaseReport reads the stored computer list and
' builds one report per host. Both collectors check the requested printer, create a report object
' from the resource name, attach the form's _dataHandler, copy the backend connection settings
' into ADConnectionManager, collect, fill ReportGrid, and then export and mail as their "Y" flags
' request. The shared state is _dataHandler's resource, domain and host fields, which the report
' object reads, so they must be set before Collect is called.
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' An error jumps to Err_Fill, which logs it and resumes at Exit_Fill. The progress control is
    ''' therefore incremented once after the table check and once on exit, even when a step fails.
    ''' </summary>
    Private Sub PrepareStandardReportData(ByRef strTables As String, ByRef lstr_ReportResource As String, ByRef lstr_ReportName As String, ByRef lstr_TabName As String, ByRef iHostInputOption As Short, ByRef lstr_ProfileName As String, ByRef objProfileType As ScheduleHelpers.ProfileType2, ByRef lstr_ReportFrom As String, ByRef lstr_ExportFlag As String, ByRef lstr_ExportFormat As String, ByRef lstr_PrintFlag As String, ByRef lstr_PrinterName As String, ByVal lstr_MailEnabled As String, ByVal lstr_AttachmentFormat As String, ByVal lstr_MailTo As String, ByVal lstr_MailFrom As String, ByVal lstr_MailSubject As String, ByVal lstr_MailBody As String, ByVal lstr_SmtpServer As String, ByVal lstr_ZipFlag As String)
        On Error GoTo Err_Fill
        Dim lobj_Domain As Object
        Dim lobj_Host As Object
        Dim lbool_DomainFlag As Boolean
        Dim llng_Domain As Integer
        Dim Lbool_LoopFlag As Boolean
        Dim lbool_DomainResourceFlag As Boolean
        Dim lstr_ReferenceDomain As String
        Dim lstr_TempStaticProfileTable As String
        lobj_Host = Nothing
        lobj_Domain = Nothing

        lstr_ReferenceDomain = String.Empty
        lstr_TempStaticProfileTable = String.Empty

        'Make a fresh try to Cheeck and Create of Schedule DB Table
        If BackEndDatabase = DatabaseKind.MDB Then
            ' The SQL Server variant also receives the table timestamp prefix, which names the
            ' per-run tables used below.
            _dataHandler.CheckDb(lstr_ReportResource)
        Else 'Backend is MS SQL Server
            _dataHandler.CheckScheduleSQLDB(lstr_ReportResource, _dataHandler.Gstr_TableTimeStamp)
        End If
        _progressControl.Increment()
        'Select the Computers of Entire Domain(s) Captured in the Current Profile
        If GetDomainListForScanProfile(lstr_ProfileName, lobj_Domain, lobj_Host, lstr_TabName) = True Then
            If Not IsNothing(lobj_Domain) Then
                ' This is decided once before the loop, because the resource is the same for every
                ' domain. It chooses between whole-domain collection and per-host collection.
                lbool_DomainResourceFlag = IsDomainResourceName(lstr_ReportResource)
                ' The domain list is read as a zero-based array and UBound gives its last index,
                ' so a list of two domains runs with indexes 0 and 1.
                For llng_Domain = 0 To UBound(lobj_Domain)
                    Lbool_LoopFlag = False
                    ' The flag starts True, so a domain whose computer list is already stored goes
                    ' straight to collection. It becomes False only when
                    ' SaveComputerListForScanProfile returns False.
                    lbool_DomainFlag = True
                    'Copy the List of Scanned Computers into Profile Computer List Table
                    If BackEndDatabase = DatabaseKind.SQL Then
                        ' On SQL Server the table name carries the timestamp prefix inside
                        ' brackets, so a prefix "X_" gives "[X_tblProfileComputerList]". Access
                        ' uses the plain table name.
                        lstr_TempStaticProfileTable = "[" & _dataHandler.Gstr_TableTimeStamp & "tblProfileComputerList]"
                    Else 'MS Access DB
                        lstr_TempStaticProfileTable = "tblProfileComputerList"
                    End If
                    ' The list is saved only when no row exists for this profile and domain, so
                    ' repeated runs reuse the stored list instead of adding duplicates.
                    If Not RecordExists("SELECT [Profile Name] FROM " & lstr_TempStaticProfileTable & " WHERE [Profile Name] = " & Quotes(lstr_ProfileName) & " AND [Domain Name] = " & Quotes(lobj_Domain(llng_Domain)), strTables) Then
                        lbool_DomainFlag = SaveComputerListForScanProfile(strTables, lstr_ProfileName, objProfileType, lobj_Domain(llng_Domain), _
                            _dataHandler.Gstr_TableTimeStamp)
                    End If
                    If lbool_DomainFlag Then
                        If Lbool_LoopFlag = False Then
                            ' Domain-level resources get report option 2 and a single report for
                            ' the domain. Other resources get one report per host stored for the
                            ' domain.
                            If lbool_DomainResourceFlag Then
                                'Fill the Report Grid with Specific Domain Data from Existing Audit Results
                                Call CollectAndExportReport(strTables, _taskName, lstr_ReportResource, lstr_ReportName, _
                                                    CStr(lobj_Domain(llng_Domain)), 2S, lstr_ProfileName, objProfileType, _
                                                    lstr_ExportFlag, lstr_ExportFormat, lstr_PrintFlag, lstr_PrinterName, lstr_MailEnabled, lstr_AttachmentFormat, lstr_MailTo, lstr_MailFrom, lstr_MailSubject, lstr_MailBody, lstr_SmtpServer, _
                                                    lstr_ZipFlag)
                            Else
                                'Populate the Report Grid with Audit Resulted Data
                                Call CollectAndExportDatabaseReport(strTables, _taskName, lstr_ReportResource, lstr_ReportName, _
                                            CStr(lobj_Domain(llng_Domain)), lstr_ProfileName, objProfileType, _
                                            lstr_ExportFlag, lstr_ExportFormat, _
                                            lstr_PrintFlag, lstr_PrinterName, lstr_MailEnabled, lstr_AttachmentFormat, lstr_MailTo, lstr_MailFrom, _
                                lstr_MailSubject, lstr_MailBody, lstr_SmtpServer, _
                                            lstr_ZipFlag)
                            End If
                        Else
                            WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), 0, "This evaluation version of NTFS Security Auditor generates reports for a single domain only. This version generates reports only for the " & Quotes(lstr_ReferenceDomain) & " domain (based on the domain you had selected during the first run of the application", "Schedule", "Standard Report Power export", lobj_Domain(llng_Domain))
                        End If
                    Else
                        ' The domain is logged with the tab name as context, and the loop moves on
                        ' to the next domain.
                        WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), 0, "No computers were found in the " & Quotes(lobj_Domain(llng_Domain)) & " domain for " & Quotes(lstr_ProfileName) & " profile.", "Schedule", "PrepareStandardReportData", lstr_TabName)
                    End If
                Next llng_Domain
            End If
        End If
Exit_Fill:
        ' This cleanup is reached both on normal completion and after an error through Resume
        ' Exit_Fill.
        If Not IsNothing(lobj_Domain) Then
            lobj_Domain = Nothing
        End If
        If Not IsNothing(lobj_Host) Then
            lobj_Host = Nothing
        End If
        _progressControl.Increment()
        Exit Sub
Err_Fill:
        ' Err.Number and Err.Description go to the log. Resume Exit_Fill then runs the cleanup and
        ' the second progress increment, so an error does not skip them.
        WriteToLogFile(NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "PrepareStandardReportData", Nothing)
        Resume Exit_Fill
    End Sub

    ''' <summary>
    ''' Runs under On Error Resume Next, so a failing statement is skipped and the rest still runs.
    ''' For example, if Collect raises an error, lbool_FillFlag keeps its default False and the grid
    ''' is not filled, but the export and mail steps still run against DefaultQuery.
    ''' lsint_ReportOption is passed through to Collect for some resources.
    ''' </summary>
    Private Sub CollectAndExportReport(ByRef strTables As String, ByRef lstr_TaskName As String, ByRef lstr_ReportResource As String, ByRef lstr_ReportName As String, ByRef lstr_Domain As String, _
       ByRef lsint_ReportOption As Short, ByRef lstr_ProfileName As String, ByRef objProfileType As ScheduleHelpers.ProfileType2, _
       ByRef lstr_ExportFlag As String, ByRef lstr_ExportFormat As String, ByRef lstr_PrintFlag As String, ByRef lstr_PrinterName As String, _
       ByVal lstr_MailEnabled As String, ByVal lstr_AttachmentFormat As String, ByVal lstr_MailTo As String, ByVal lstr_MailFrom As String, _
       ByVal lstr_MailSubject As String, ByVal lstr_MailBody As String, ByVal lstr_SmtpServer As String, _
       ByVal lstr_ZipFlag As String)
        On Error Resume Next
        Dim lbool_FillFlag As Boolean
        Dim lbool_PrinterFlag As Boolean
        Dim lobj_ReportClass As Object
        Dim lobj_Printer As Object
        Dim lstr_Host As String
        Dim lstr_ReportTitle As String
        Dim lstr_Domain_display As String
        Dim lstr_Components As String = ""
        Dim lbool_ZipFlag As Boolean
        lstr_ReportTitle = String.Empty
        'Check whether Printer is Selected to Export to or not ?
        If lstr_PrinterName <> "" Then
            lbool_PrinterFlag = False
            'Check the Selected Printer Name is available for use or not based on Printer Setting from Machine 
            For Each lobj_Printer In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                If lobj_Printer = lstr_PrinterName Then
                    lstr_PrinterName = lobj_Printer
                    lbool_PrinterFlag = True
                    Exit For
                End If
            Next
            'Printer Setting is Wrong. So No Data to Insert into Profile Execution List
            If Not lbool_PrinterFlag Then Exit Sub
        End If
        'Clear the Grid so at least no data leak
        ReportGrid.ColumnCount = 0
        'Initialize the Report based on Resource
        LblStatus.Text = "Collecting..."
        _dataHandler.GStr_Resource = lstr_ReportResource
        'Refine Host Name based Report Export File Name (Remaining Characters after Backslash [\\])
        lstr_Host = lstr_Domain
        ' With no backslash, for example "CORP", the value is a domain and the host is empty. With
        ' "CORP\PC01", the domain is cleared and the host becomes "PC01", the text after the first
        ' backslash.
        If InStr(lstr_Host, "\") = 0 Then
            _dataHandler.GStr_Domain = lstr_Host
            _dataHandler.GStr_Host = ""
        Else
            _dataHandler.GStr_Domain = ""
            _dataHandler.GStr_Host = Mid(lstr_Host, InStr(lstr_Host, "\") + 1)
        End If
        'Create Resource Object to Generate Respective Reports
        lobj_ReportClass = CreateObjectForARKManager(Strings.Left(lstr_ReportResource, Len(lstr_ReportResource) - 1))
        'Set DataHandler Object of Current Form to ARK Module 
        lobj_ReportClass.gobj_DataHandler = _dataHandler
        'To overcome the connection not happening properly with backend issue.
        NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = BackEndDatabase
        NTFSAuditorCommon.ADConnectionManager.SQLServerName = SQLServerName
        NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = SQLServerUserName
        NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
        NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = CurrentAuthMode
        ' The Collect call depends on the resource. "Domains" with the summary, shares or
        ' applications tab gets two empty strings plus the report option and profile.
        ' "EnvironmentInfos" first clears the connection manager and credentials, then passes 0,
        ' the report option and the profile. Every other resource passes only the component string
        ' and False. GStr_Tab is read here but not set in this method.
        If (_dataHandler.GStr_Resource = "Domains" And (_dataHandler.GStr_Tab = "Domains-Summary" Or _dataHandler.GStr_Tab = "Domains-Shares" Or _dataHandler.GStr_Tab = "Domains-Applications")) Then
            lbool_FillFlag = lobj_ReportClass.Collect("", "", lstr_Components, False, lsint_ReportOption, lstr_ProfileName)
        ElseIf _dataHandler.GStr_Resource = "EnvironmentInfos" Then
            lobj_ReportClass.ConnectionMGRObject = Nothing
            lobj_ReportClass.ConnectAsUserName = Nothing
            lobj_ReportClass.ConnectAsUserPassword = Nothing
            lbool_FillFlag = lobj_ReportClass.Collect(lstr_Components, False, 0, lsint_ReportOption, lstr_ProfileName)
        Else
            lbool_FillFlag = lobj_ReportClass.Collect(lstr_Components, False)
        End If
        'True Means the Report is Filled successfully into the Grid
        LblStatus.Text = "Exporting..."
        ' The grid is filled from the report object's DefaultQuery only after a successful
        ' Collect.
        If lbool_FillFlag Then
            'Fill the Report Collected from Scanning
            FillDGrid(ReportGrid, lobj_ReportClass.DefaultQuery, strTables, "", False, True)
        End If

        ' The display name is the text after the first backslash, so "CORP\PC01" gives the title
        ' "PC01-" plus the report name, and "CORP" gives "CORP-" plus the report name.
        If lstr_ExportFlag = "Y" Then
            If InStr(lstr_Host, "\") = 0 Then
                lstr_Domain_display = lstr_Host
            Else
                lstr_Domain_display = Mid(lstr_Host, InStr(lstr_Host, "\") + 1)
            End If
            lstr_ReportTitle = lstr_Domain_display & "-" & lstr_ReportName
            Call ShowReportFromQuery(lstr_ReportTitle, lobj_ReportClass.DefaultQuery, strTables, _dataHandler.Gstr_ExportPath, lstr_ExportFormat, lstr_Domain_display, lstr_PrintFlag, lstr_PrinterName, "")
        End If
        'Send the Report through mail
        If lstr_MailEnabled = "Y" Then
            If InStr(lstr_Host, "\") = 0 Then
                lstr_Domain_display = lstr_Host
            Else
                lstr_Domain_display = Mid(lstr_Host, InStr(lstr_Host, "\") + 1)
            End If
            lstr_ReportTitle = lstr_Domain_display & "-" & lstr_ReportName
            If lstr_ZipFlag = "Y" Then
                lbool_ZipFlag = True
            Else
                lbool_ZipFlag = False
            End If
            SendPowerMail(_dataHandler.Gstr_ExportPath, lstr_MailTo, lstr_MailFrom, lstr_SmtpServer, lstr_MailSubject, lstr_MailBody, lstr_AttachmentFormat, lbool_ZipFlag, lstr_Domain_display, lstr_ReportTitle, lobj_ReportClass.DefaultQuery, strTables, False, "", False, Nothing)
        End If

        lstr_Components = Nothing
        lobj_ReportClass = Nothing
    End Sub

    ''' <summary>
    ''' Builds one report per computer row stored for the profile and domain. The printer check,
    ''' grid clearing, report object creation and connection setup happen once, and the same report
    ''' object is reused for every host. On Error Resume Next applies here as in
    ''' CollectAndExportReport.
    ''' </summary>
    Private Sub CollectAndExportDatabaseReport(ByRef strTables As String, ByRef lstr_TaskName As String, ByRef lstr_ReportResource As String, ByRef lstr_ReportName As String, ByRef lstr_Domain As String, _
       ByRef lstr_ProfileName As String, ByRef objProfileType As ScheduleHelpers.ProfileType2, _
       ByRef lstr_ExportFlag As String, ByRef lstr_ExportFormat As String, ByRef lstr_PrintFlag As String, ByRef lstr_PrinterName As String, _
       ByVal lstr_MailEnabled As String, ByVal lstr_AttachmentFormat As String, ByVal lstr_MailTo As String, ByVal lstr_MailFrom As String, _
       ByVal lstr_MailSubject As String, ByVal lstr_MailBody As String, ByVal lstr_SmtpServer As String, _
       ByVal lstr_ZipFlag As String)
        On Error Resume Next
        Dim lbool_FillFlag As Boolean
        Dim lbool_PrinterFlag As Boolean
        Dim lbool_ConnectionFlag As Boolean
        Dim lobj_Recordset As Object
        Dim lobj_ReportClass As Object
        Dim lobj_Connection As Object
        Dim lobj_Printer As Object
        Dim lbool_RecordsetFlag As Boolean
        Dim lstr_Host As String
        Dim lstr_ReportTitle As String
        Dim lstr_Host_display As String
        Dim lstr_Components As String = String.Empty
        Dim lbool_ZipFlag As Boolean
        lobj_Connection = Nothing
        lobj_Recordset = Nothing
        lstr_ReportTitle = String.Empty
        lbool_ConnectionFlag = False
        lbool_RecordsetFlag = False
        'Check whether Printer is Selected to Export to or not ?
        If lstr_PrinterName <> "" Then
            ' An unmatched printer name exits before any connection is opened, so there is nothing
            ' to close on that path.
            lbool_PrinterFlag = False
            'Check the Selected Printer Name is available for use or not based on Printer Setting from Machine 
            For Each lobj_Printer In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                If lobj_Printer = lstr_PrinterName Then
                    lstr_PrinterName = lobj_Printer
                    lbool_PrinterFlag = True
                    Exit For
                End If
            Next
            'Printer Setting is Wrong. So No Data to Insert into Profile Execution List
            If Not lbool_PrinterFlag Then Exit Sub
        End If
        'Clear the Grid so at least no data leak
        ReportGrid.ColumnCount = 0
        'Create Resource Object to Generate Respective Reports
        lobj_ReportClass = CreateObjectForARKManager(Strings.Left(lstr_ReportResource, Len(lstr_ReportResource) - 1))
        'Set DataHandler Object of Current Form to ARK Module 
        lobj_ReportClass.gobj_DataHandler = _dataHandler
        'To overcome the connection not happening properly with backend issue.
        NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = BackEndDatabase
        NTFSAuditorCommon.ADConnectionManager.SQLServerName = SQLServerName
        NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = SQLServerUserName
        NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
        NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = CurrentAuthMode
        'Read the Computers of the Domain from Profile Computer List Table
        If BackEndDatabase = DatabaseKind.MDB Then
            lobj_Connection = CreateObject("ADODB.Connection")
            lobj_Recordset = CreateObject("ADODB.Recordset")
            lbool_ConnectionFlag = OpenConnection(lobj_Connection, strTables)
            If lbool_ConnectionFlag Then
                lbool_RecordsetFlag = OpenRecordSet(lobj_Recordset, "SELECT * FROM [tblProfileComputerList] WHERE [Profile Name] = " & Quotes(lstr_ProfileName) & "AND [Domain Name] = " & Quotes(lstr_Domain), lobj_Connection, ScheduleHelpers.CursorType.adOpenForwardOnly, ScheduleHelpers.LockType.adLockReadOnly, ScheduleHelpers.CursorLocation.adUseServer)
            End If
        Else 'Backend is MS SQL Server
            lbool_ConnectionFlag = OpenDBConnectionEx(lobj_Connection, strTables)
            If lbool_ConnectionFlag Then
                lbool_RecordsetFlag = OpenRecordsetEx(lobj_Connection, lobj_Recordset, "SELECT * FROM [" & _dataHandler.Gstr_TableTimeStamp & "tblProfileComputerList] WHERE [Profile Name] = " & Quotes(lstr_ProfileName) & "AND [Domain Name] = " & Quotes(lstr_Domain))
            End If
        End If
        ' Hosts are read only when both the connection and the recordset opened. Otherwise control
        ' falls through to the cleanup.
        If lbool_ConnectionFlag Then
            If lbool_RecordsetFlag Then
                ' Err is cleared here and again before each MoveNext. The check at the top of the
                ' loop therefore sees only errors from MoveNext or the EOF read, and a failure
                ' while handling one host does not stop the rest.
                Err.Clear()
                Do While Not lobj_Recordset.EOF
                    If Err.Number <> 0 Then Exit Do
                    'Initialize the Report based on Resource
                    LblStatus.Text = "Collecting..."
                    _dataHandler.GStr_Resource = lstr_ReportResource
                    ' Each row's "Host Name" becomes the host for this pass and is written into
                    ' _dataHandler before Collect runs.
                    lstr_Host = lobj_Recordset("Host Name").Value
                    ' Only "Users" keeps the domain alongside the host. Every other resource
                    ' clears the domain, which also keeps "(domain)" out of the title built below.
                    If _dataHandler.GStr_Resource <> "Users" Then
                        _dataHandler.GStr_Domain = ""
                        _dataHandler.GStr_Host = lstr_Host
                    Else
                        _dataHandler.GStr_Domain = lstr_Domain
                        _dataHandler.GStr_Host = lstr_Host
                    End If
                    lbool_FillFlag = False
                    ' "Events" takes an extra empty-string argument. lbool_FillFlag is reset
                    ' first, so a Collect that raises an error leaves it False and this host's
                    ' grid is not filled.
                    If _dataHandler.GStr_Resource = "Events" Then
                        lbool_FillFlag = lobj_ReportClass.Collect(lstr_Components, False, "")
                    Else
                        lbool_FillFlag = lobj_ReportClass.Collect(lstr_Components, False)
                    End If
                    'True Means the Report is Filled successfully into the Grid
                    LblStatus.Text = "Exporting..."
                    If lbool_FillFlag Then
                        'Fill the Report Collected from Scanning
                        FillDGrid(ReportGrid, lobj_ReportClass.DefaultQuery, strTables, "", False, True)
                    End If
                    ' The title uses the full host value. For "Users" with host "PC01" in domain
                    ' "CORP" it is "PC01(CORP)-" plus the report name, while the display name
                    ' passed alongside is the text after any backslash.
                    If lstr_ExportFlag = "Y" Then
                        If InStr(lstr_Host, "\") = 0 Then
                            lstr_Host_display = lstr_Host
                        Else
                            lstr_Host_display = Mid(lstr_Host, InStr(lstr_Host, "\") + 1)
                        End If
                        lstr_ReportTitle = ""
                        If _dataHandler.GStr_Domain <> "" Then
                            lstr_ReportTitle = lstr_Host & "(" & lstr_Domain & ")" & "-" & lstr_ReportName
                        Else
                            lstr_ReportTitle = lstr_Host & "-" & lstr_ReportName
                        End If
                        Call ShowReportFromQuery(lstr_ReportTitle, lobj_ReportClass.DefaultQuery, strTables, _dataHandler.Gstr_ExportPath, lstr_ExportFormat, lstr_Host_display, lstr_PrintFlag, lstr_PrinterName, "")
                    End If
                    'Send the Report through mail
                    If lstr_MailEnabled = "Y" Then
                        LblStatus.Text = "Emailing.." & Space(1) & lstr_ReportTitle
                        If InStr(lstr_Host, "\") = 0 Then
                            lstr_Host_display = lstr_Host
                        Else
                            lstr_Host_display = Mid(lstr_Host, InStr(lstr_Host, "\") + 1)
                        End If
                        ' The title is rebuilt from the same rule as the export step, so mail is
                        ' titled correctly even when exporting is off.
                        lstr_ReportTitle = ""
                        If _dataHandler.GStr_Domain <> "" Then
                            lstr_ReportTitle = lstr_Host & "(" & lstr_Domain & ")" & "-" & lstr_ReportName
                        Else
                            lstr_ReportTitle = lstr_Host & "-" & lstr_ReportName
                        End If
                        If lstr_ZipFlag = "Y" Then
                            lbool_ZipFlag = True
                        Else
                            lbool_ZipFlag = False
                        End If
                        ' Unlike CollectAndExportReport, this call passes the full host value
                        ' lstr_Host rather than the display name.
                        SendPowerMail(_dataHandler.Gstr_ExportPath, lstr_MailTo, lstr_MailFrom, lstr_SmtpServer, lstr_MailSubject, lstr_MailBody, lstr_AttachmentFormat, lbool_ZipFlag, lstr_Host, lstr_ReportTitle, lobj_ReportClass.DefaultQuery, strTables, False, "", False, Nothing)
                    End If
                    lstr_Components = Nothing
                    Err.Clear()
                    ' The report for the current host is finished before the recordset moves, so
                    ' each row yields at most one export and one mail.
                    lobj_Recordset.MoveNext()
                Loop
            End If
        End If
        ' The cleanup runs whether or not the connection or recordset opened, and gets whatever
        ' objects were created above.
        lobj_ReportClass = Nothing
        CloseRecordset(lobj_Recordset, True)
        CloseConnection(lobj_Connection)
    End Sub

End Class
