' Runs a permission search over the shares chosen in AuditReportInfoSelection and records a status
' row for each share. The method can first purge earlier results, either from a local MDB file or
' from a SQL database named after the machine. It then reads each share's folder options, builds a
' pipe-joined status key, and asks the user whether to refresh when the previous collection was
' canceled. Accepted shares are gathered into four parallel arrays and handed to a BuiltinReports
' object, which runs either a folder-only or a file-inclusive search. Afterwards each share is
' stamped as done, or with the cancel text. Each database call repeats the same choice between the
' MDB and SQL database name.
Imports App.SystemReport
Imports NTFSAuditorCommon.mGlob

Partial Public Class Reports
    Private Enum ReportCategory
        ReportCategory_Unknown
        ReportCategory_DOMAIN_USER_RESOURCE_REPORTS
        ReportCategory_PERMISSIONS_REPORTS
    End Enum
    ''' <summary>
    ''' Members take the implicit values 0, 1 and 2, so ObjectTypeAll is the value of an
    ''' uninitialized variable of this type.
    ''' </summary>
    Public Enum ObjectTypeEnum
        ObjectTypeAll
        ObjectTypeFolders
        ObjectTypeFiles
    End Enum

    ''' <summary>
    ''' interactive is tested as a Boolean, so any nonzero value selects the on-screen controls.
    ''' cancelText is written back to the caller from the cancel text box whenever that box exists.
    ''' Runtime errors jump to ErrorHandler, which logs them and resumes at CleanUp, so no exception
    ''' reaches the caller.
    ''' </summary>
    Private Sub SearchSharedFolderPermissions(ByRef reportId As String, ByRef interactive As Integer, ByRef purgeData As Boolean, Optional ByRef cancelText As String = Nothing)
        Dim optionFlag, shareOptionFlag As Boolean
        Dim refreshAnswer As DialogResult
        Dim shareLevel As Short
        On Error GoTo ErrorHandler
        Dim collectionStatus As String
        Dim secondOptionFlag As Boolean
        Dim shareIndex, pendingCount, shareCount, tableIndex As Short
        Dim builtinReports As NTFSAuditorDataCom.BuiltinReports
        Dim enumeratorDbName, statusKey As String
        Dim tableNames() As String
        Dim shareOptions() As Object
        Dim shareNames() As Object = Nothing
        shareOptions = Nothing
        Dim domainNames() As Object
        Dim shareLevels() As Object = Nothing
        secondOptionFlag = False
        builtinReports = New NTFSAuditorDataCom.BuiltinReports
        collectionStatus = String.Empty
        domainNames = Nothing
        Dim oSelectedShare As NTFSAuditorCommon.ShareFolderWrapper
        Dim oSelectedShare_Power As NTFSAuditorCommon.ShareFolderWrapper
        Dim oSharesNotSetDomain As NTFSAuditorCommon.ShareFolderWrapper
        With _dataHandler
            .GGrid.ColumnCount = 0
            enumeratorDbName = .DbName("Enumerator")
            ' The purge runs before any status check, so a later No answer still leaves the
            ' cleared tables empty.
            If purgeData Then
                ' MDB backend: each table in Tables is cleared in the file given by DbName(".")
                ' with an empty filter, and the status rows for this reportId are removed from
                ' tblStatus. The clears sit inside the share loop, so they run once for every
                ' nonblank share.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                        For Each oSelectedShare In AuditReportInfoSelection.ShareWrapper
                            If Trim(oSelectedShare.ShareName) <> "" Then
                                For tableIndex = 0 To UBound(Tables)
                                    DatabaseHelpers.Zap(Tables(tableIndex), .DbName("."), "")
                                    DatabaseHelpers.Zap("tblStatus", .DbName("."), "ReportName = " & DatabaseHelpers.Quotes(reportId))
                                Next
                            End If
                        Next
                    End If
                Else
                    ' SQL backend: the target database name is built from the local machine name,
                    ' and status rows are removed from PowerSearchtblStatus rather than tblStatus.
                    If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                        For Each oSelectedShare_Power In AuditReportInfoSelection.ShareWrapper
                            If Trim(oSelectedShare_Power.ShareName) <> "" Then
                                For tableIndex = 0 To UBound(Tables)
                                    DatabaseHelpers.ZapSQLTable(Tables(tableIndex), "NTFSSecurityAuditor-" & My.Computer.Name, "")
                                    DatabaseHelpers.ZapSQLTable("[PowerSearchtblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "ReportName = " & DatabaseHelpers.Quotes(reportId))
                                Next
                            End If
                        Next
                    End If
                End If
            End If

            shareCount = 0
            pendingCount = 0

            If Not IsNothing(AuditReportInfoSelection) AndAlso AuditReportInfoSelection.ShareWrapper.Count > 0 Then
                ' Folder options are loaded once, before the share loop, and the optionFlag passed
                ' here becomes the last field of every status key below.
                LoadFolderPermissionOptions(CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, _
                        .DbName("."), .SingleSQLDbName("."))), _
                    reportId, optionFlag, secondOptionFlag, False, False)
                For Each oSharesNotSetDomain In AuditReportInfoSelection.ShareWrapper
                    If Trim(oSharesNotSetDomain.ShareName) <> "" Then
                        ' Each share's own option flag and level are looked up using that share's
                        ' domain, so two shares with the same name in different domains can get
                        ' different keys.
                        GetFolderOptionsForSharedFolder(oSharesNotSetDomain.ShareName, _
                            CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, _
                                .DbName("."), .SingleSQLDbName("."))), _
                            reportId, _
                            shareOptionFlag, _
                            shareLevel, _
                            oSharesNotSetDomain.DomainName)
                        ' The key format is name|shareOption|level|option. A share named Data with
                        ' True, 2 and False gives "Data|True|2|False". The same format is rebuilt
                        ' after the search, so the status read here and the status written later
                        ' refer to the same key.
                        statusKey = oSharesNotSetDomain.ShareName & "|" & shareOptionFlag & "|" & shareLevel & "|" & optionFlag

                        DatabaseHelpers.GetBuiltinReportStatus(statusKey, _
                            reportId, _
                            CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, _
                                .DbName("."), .SingleSQLDbName("."))), _
                            collectionStatus, _
                            .GetTableResName("Power Search"))
                        ' A prompt appears only when the previous status is "C".
                        If collectionStatus = "C" Then
                            refreshAnswer = System.Windows.Forms.MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", _
                                "NTFS Security Auditor", _
                                System.Windows.Forms.MessageBoxButtons.YesNo, _
                                System.Windows.Forms.MessageBoxIcon.Question)
                        End If
                        ' refreshAnswer starts as DialogResult.None and keeps its value between
                        ' iterations. Shares that were never prompted fall into the Else branch,
                        ' which adds them exactly as Yes does, so only an explicit No stops
                        ' processing.
                        If refreshAnswer = System.Windows.Forms.DialogResult.Yes Then
                            shareCount += 1
                            ' Each ReDim Preserve to upper bound shareCount leaves one empty
                            ' trailing slot. After two shares, each array has three elements:
                            ' indices 0 and 1 are filled and index 2 is Nothing.
                            ReDim Preserve shareNames(shareCount)
                            shareNames(shareCount - 1) = oSharesNotSetDomain.ShareName
                            ReDim Preserve shareOptions(shareCount)
                            shareOptions(shareCount - 1) = shareOptionFlag
                            ReDim Preserve shareLevels(shareCount)
                            shareLevels(shareCount - 1) = shareLevel
                            ReDim Preserve domainNames(shareCount)
                            domainNames(shareCount - 1) = oSharesNotSetDomain.DomainName
                        ElseIf refreshAnswer = System.Windows.Forms.DialogResult.No Then
                            ' No leaves the whole method at once. No share is searched, CleanUp is
                            ' skipped, and any purge done above stays in effect.
                            Exit Sub
                        Else
                            shareCount += 1
                            ReDim Preserve shareNames(shareCount)
                            shareNames(shareCount - 1) = oSharesNotSetDomain.ShareName
                            ReDim Preserve shareOptions(shareCount)
                            shareOptions(shareCount - 1) = shareOptionFlag
                            ReDim Preserve shareLevels(shareCount)
                            shareLevels(shareCount - 1) = shareLevel
                            ReDim Preserve domainNames(shareCount)
                            domainNames(shareCount - 1) = oSharesNotSetDomain.DomainName
                        End If
                    End If
                Next
            End If

            If shareCount > 0 Then
                ' Only tableNames(0) and tableNames(1) are passed to the search, so Tables must
                ' hold at least two entries.
                tableNames = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(Tables)
                ' shareNames is passed with its empty trailing slot included.
                PurgeReportEntries(reportId, shareNames, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, _
                        .DbName("."), .SingleSQLDbName("."))))

                ' The search runs only when both flags are True; otherwise no search runs, but the
                ' status rows below are still written.
                If IsSearchReport = True And IsAuditReport = True Then
                    ' Interactive runs bind the form's progress and cancel controls, while
                    ' non-interactive runs bind the export text boxes instead.
                    If interactive Then
                        builtinReports.IsInteractive = "Y"
                        builtinReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                        builtinReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                        builtinReports.PermissionReportCancel = PermissionReportCancel
                    Else
                        builtinReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                        builtinReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        builtinReports.IsInteractive = "N"
                    End If
                    builtinReports.AuditReportInfoSelection = AuditReportInfoSelection
                    builtinReports.AdvancedPermissions = AuditReportInfoSelection.Permissions
                    AdvancedPermissions = AuditReportInfoSelection.Permissions
                    builtinReports.AppPath = DatabaseHelpers.GStr_AppPath
                    builtinReports.ReportId = reportId
                    builtinReports.ConnectionMGRObject = _connectionManager
                    builtinReports.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                    builtinReports.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                    builtinReports.ReportName = ReportName
                    builtinReports.IsSearchReport = IsSearchReport
                    builtinReports.TimeStampName = _dataHandler.Gstr_TableTimeStamp
                    ' Without IncludeFiles only folders are searched; with it, the file-inclusive
                    ' search is called with the same arguments.
                    If AuditReportInfoSelection.IncludeFiles = False Then
                        builtinReports.SearchSharedFolderAuditPermissions(shareNames, shareOptions, shareLevels, tableNames(0), tableNames(1), optionFlag, domainNames)
                    Else
                        builtinReports.SearchShareFileAuditPermissions(shareNames, shareOptions, shareLevels, tableNames(0), tableNames(1), optionFlag, domainNames)
                    End If
                End If

                ' The loop runs up to UBound and so reaches the empty trailing slot. CStr(Nothing)
                ' yields an empty string, and the Trim check skips that slot.
                For shareIndex = 0 To UBound(shareNames)
                    If Trim(CStr(shareNames(shareIndex))) <> "" Then
                        statusKey = shareNames(shareIndex) & "|" & shareOptions(shareIndex) & "|" & shareLevels(shareIndex) & "|" & optionFlag
                        ' cancelText is refreshed on each iteration, so the caller receives the
                        ' box's text as it stood at the last share processed.
                        If _cancelTextBox IsNot Nothing Then
                            cancelText = _cancelTextBox.Text
                        End If
                        ' A nonempty cancel box stores its text as the current share's status and
                        ' ends the loop, so later shares get no status row. Otherwise the share is
                        ' marked "D".
                        If Not _cancelTextBox Is Nothing AndAlso _cancelTextBox.Text <> "" Then
                            Dim o_startTime = System.DateTime.Now()
                            ' The format gives a two-digit day, abbreviated month name, four-digit
                            ' year and a 12-hour time with an AM/PM designator, using the current
                            ' culture.
                            Dim sh_StartTime = o_startTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                            SetFolderPermissionReportStatus(statusKey, reportId, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName("."))), _
                                _cancelTextBox.Text, CurrentWindowHandle, sh_StartTime)
                            Exit For
                        Else
                            Dim o_startTime = System.DateTime.Now()
                            Dim sh_StartTime = o_startTime.ToString("dd MMM, yyyy hh:mm:ss tt")
                            SetFolderPermissionReportStatus(statusKey, reportId, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName("."))), _
                                "D", CurrentWindowHandle, sh_StartTime)
                        End If
                    End If
                Next
            End If
        End With
CleanUp:
        ' CleanUp is reached both after normal completion and through Resume from ErrorHandler.
        shareNames = Nothing
        shareLevels = Nothing
        shareOptions = Nothing
        tableNames = Nothing
        Exit Sub
ErrorHandler:
        ' The error number and description are logged under the class and method name before
        ' execution resumes at CleanUp.
        WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
        Resume CleanUp
    End Sub

End Class
