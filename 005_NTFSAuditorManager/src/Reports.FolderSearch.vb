' Collects NTFS permission data for a list of shared folders and records a run status for each
' folder under one report. RunReport can first purge earlier results. It then asks whether to
' refresh folders whose last collection was canceled, and builds parallel arrays of folder paths,
' flags, levels and details. Those arrays go to one of two collectors: the late-bound report
' resources COM object for standard reports, or a BuiltinReports instance for search reports and
' some fixed report IDs. Results and status rows live either in an MDB file or in a per-computer
' SQL database, and the back end setting is checked each time a location is needed.
Option Strict Off
Option Explicit On

Imports App.SystemReport
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Reports

    ''' <summary>
    ''' reportId keys every purge and status row. A nonzero windowHandle means an interactive run
    ''' that uses the on-screen progress boxes, and zero means the export path. sharedFolders must
    ''' be an array of folder paths, and blank entries are skipped throughout. cancelText is set to
    ''' the cancel box text, when that box exists, for each folder the status loop reaches.
    ''' </summary>
    Private Sub RunReport(ByRef reportId As String, ByRef windowHandle As Integer, ByRef purgeData As Boolean, ByRef objectType As ObjectTypeEnum, Optional ByRef sharedFolders As Object = Nothing, Optional ByRef cancelText As String = Nothing)
        ' Any runtime error jumps to the handler, which logs it and resumes at ExitPoint; the
        ' early Exit Sub returns leave without passing through ExitPoint.
        On Error GoTo ErrorHandler
        Dim reportStatus As String
        Dim includeSubFolders As Boolean
        Dim folderOption As Boolean
        Dim folderFlag As Boolean
        Dim answer As System.Windows.Forms.DialogResult
        ' These counters are Short, so folder indices and counts stay within the 16-bit signed
        ' range.
        Dim i, j, counter, folderCount, folderLevel, tableIndex As Short
        Dim reportResources As Object
        Dim builtinReport As NTFSAuditorDataCom.BuiltinReports
        Dim connection, rsShareProp, rsShareSecurity As Object
        Dim folderDetails, enumeratorDbName, statusKey As String
        Dim tableNames() As String
        Dim folderFlags() As Object
        Dim folders() As Object
        Dim folderDetailsList() As Object
        Dim folderLevels() As Object
        Dim cancelTime As String
        Dim doneTime As String

        folderFlags = Nothing
        folderOption = False
        builtinReport = New NTFSAuditorDataCom.BuiltinReports()
        reportStatus = String.Empty
        folderDetails = String.Empty
        folderDetailsList = Nothing
        connection = Nothing
        rsShareProp = Nothing
        rsShareSecurity = Nothing

        With _dataHandler
            ' Clears the grid's columns before collection starts.
            .GGrid.ColumnCount = 0
            enumeratorDbName = .DbName("Enumerator")

            ' Purging only runs when sharedFolders holds at least one non-blank entry. Each such
            ' entry repeats the same deletes, because the criteria do not depend on the folder.
            If purgeData Then
                ' Back end MDB keeps results in the file database from DbName("."). Otherwise
                ' it uses the SQL database named "NTFSSecurityAuditor-" plus the computer name.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    If Not IsNothing(sharedFolders) And IsArray(sharedFolders) Then
                        For i = 0 To UBound(sharedFolders, 1)
                            If Trim(CStr(sharedFolders(i))) <> "" Then
                                For tableIndex = 0 To UBound(Tables, 1)
                                    ' Data tables are cleared with an empty criteria string, while
                                    ' status rows are limited to this reportId by the quoted
                                    ' ReportName filter.
                                    DatabaseHelpers.Zap(Tables(tableIndex), .DbName("."), "")
                                    DatabaseHelpers.Zap("tblStatus", .DbName("."), "ReportName = " & DatabaseHelpers.Quotes(reportId))
                                Next
                            End If
                        Next
                    End If
                Else
                    If Not IsNothing(sharedFolders) And IsArray(sharedFolders) Then
                        For i = 0 To UBound(sharedFolders, 1)
                            If Trim(CStr(sharedFolders(i))) <> "" Then
                                For tableIndex = 0 To UBound(Tables, 1)
                                    ' The SQL branch clears the same tables in the per-computer
                                    ' database and removes this report's rows from the bracketed
                                    ' status table.
                                    DatabaseHelpers.ZapSQLTable(Tables(tableIndex), "NTFSSecurityAuditor-" & My.Computer.Name, "")
                                    DatabaseHelpers.ZapSQLTable("[PowerSearchtblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "ReportName = " & DatabaseHelpers.Quotes(reportId))
                                Next
                            End If
                        Next
                    End If
                End If
            End If

            folderCount = 0
            counter = 0

            If Not IsNothing(sharedFolders) And IsArray(sharedFolders) Then
                ' The location is the MDB file name for the MDB back end and SingleSQLDbName
                ' otherwise; IIf is a function, so both names are evaluated on every use.
                ' includeSubFolders is not assigned anywhere else in this method, so its value
                ' comes from this call or stays False.
                Me.LoadFolderPermissionOptions(CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName("."))), reportId, includeSubFolders, folderOption, False, False)
                For i = 0 To UBound(sharedFolders, 1)
                    If Trim(CStr(sharedFolders(i))) <> "" Then
                        ' The flag, level and details for each folder are looked up by folder,
                        ' location and report.
                        Me.GetFolderOptionsForSharedFolder(sharedFolders(i), CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName("."))), reportId, folderFlag, folderLevel, folderDetails)
                        ' For example, folder \\srv\data with flag True, level 2 and subfolders
                        ' off gives the key "\\srv\data|True|2|False". The status loop at the end
                        ' rebuilds keys in the same format, so its writes match these lookups.
                        statusKey = sharedFolders(i) & "|" & folderFlag & "|" & folderLevel & "|" & includeSubFolders
                        DatabaseHelpers.GetBuiltinReportStatus(statusKey, reportId, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName("."))), reportStatus, .GetTableResName("Power Search"))
                        ' "C" marks a canceled earlier run. answer is declared once and never
                        ' reset, so after one Yes every later folder takes the Yes branch without
                        ' asking. A folder that gets no prompt before any answer takes the final
                        ' Else branch.
                        If reportStatus = "C" Then
                            answer = System.Windows.Forms.MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", "NTFS Security Auditor", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
                        End If
                        ' Yes and the default case (no prompt shown) append the folder in exactly
                        ' the same way.
                        If answer = System.Windows.Forms.DialogResult.Yes Then
                            folderCount = folderCount + 1
                            ' ReDim Preserve to folderCount keeps one spare slot past the last
                            ' entry. After two folders, folders has indices 0 to 2 and index 2 is
                            ' empty; the blank check in the final loop skips that slot.
                            ReDim Preserve folders(folderCount)
                            folders(folderCount - 1) = sharedFolders(i)
                            ReDim Preserve folderFlags(folderCount)
                            folderFlags(folderCount - 1) = folderFlag
                            ReDim Preserve folderLevels(folderCount)
                            folderLevels(folderCount - 1) = folderLevel
                            ReDim Preserve folderDetailsList(folderCount)
                            folderDetailsList(folderCount - 1) = folderDetails
                        ElseIf answer = System.Windows.Forms.DialogResult.No Then
                            ' No ends the whole run at the first declined folder, so folders
                            ' accepted before it are not collected either.
                            Exit Sub
                        Else
                            folderCount = folderCount + 1
                            ReDim Preserve folders(folderCount)
                            folders(folderCount - 1) = sharedFolders(i)
                            ReDim Preserve folderFlags(folderCount)
                            folderFlags(folderCount - 1) = folderFlag
                            ReDim Preserve folderLevels(folderCount)
                            folderLevels(folderCount - 1) = folderLevel
                            ReDim Preserve folderDetailsList(folderCount)
                            folderDetailsList(folderCount - 1) = folderDetails
                        End If
                    End If
                Next
            End If

            ' Nothing is collected or recorded when no folder was accepted, for example when every
            ' entry is blank or sharedFolders is not an array.
            If folderCount > 0 Then
                ' The COM object is created late-bound by ProgID; Option Strict Off lets the
                ' untyped property and method calls below compile.
                reportResources = CreateObject("NTFSSecurityAuditorRPT.Resources", "")
                reportResources.WndHandle = windowHandle
                reportResources.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                reportResources.DBFileName = .DbName(".")
                reportResources.ReportID = reportId
                reportResources.ReportStatusWndHandle = PermissionsReportStatusWindowHandle
                reportResources.FolderNameWndHandle = PermissionsReportFolderNameWindowHandle
                reportResources.ReportCancelStatus = PermissionsReportCancelWindowHandle
                ' tableNames(0) and tableNames(1) are used as the two target tables below, so
                ' Tables needs at least two entries.
                tableNames = VB6.Support.CopyArray(Tables)

                ' Recordset setup applies only to standard reports; search reports and the listed
                ' IDs skip it.
                If Not IsSearchReport And Not (reportId = "Report214") And Not (reportId = "Report224") And Not (reportId = "Report215") And Not (reportId = "Report225") And Not (reportId = "Report255") Then
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                        reportResources.IsMDB = False
                        ' "Where 1=2" matches no rows, so each recordset opens empty but with the
                        ' table's columns, ready for rows to be added. If either open fails, the
                        ' method returns without writing any status.
                        If Not NTFSAuditorCommon.mGlob.GetSQLRecordSet(connection, rsShareProp, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from " & tableNames(0) & " Where 1=2") Then
                            Exit Sub
                        End If
                        If Not NTFSAuditorCommon.mGlob.GetSQLRecordSet(connection, rsShareSecurity, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from " & tableNames(1) & " Where 1=2") Then
                            Exit Sub
                        End If
                        reportResources.rsShareProp = rsShareProp
                        reportResources.rsShareSecurity = rsShareSecurity
                    ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                        ' With the MDB back end no recordsets are opened; the collector has the
                        ' database file name set above.
                        reportResources.IsMDB = True
                    End If
                End If

                ' Earlier entries for the accepted folders are removed before new data is
                ' collected.
                Me.PurgeReportEntries(reportId, folders, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName("."))))

                If objectType = ObjectTypeEnum.ObjectTypeFolders Then
                    ' A non-search call for Report214, Report224 or Report255 matches none of
                    ' these three branches, so no folder data is gathered for it here, though
                    ' status rows are still written below.
                    If Not IsSearchReport And Not (reportId = "Report214") And Not (reportId = "Report224") And Not (reportId = "Report255") Then
                        reportResources.GetFolderPermissions(folders, folderFlags, folderLevels, tableNames(0), tableNames(1), includeSubFolders)
                    ElseIf IsSearchReport And Not IsAuditReport Then
                        builtinReport.AppPath = DatabaseHelpers.GStr_AppPath
                        builtinReport.ReportId = reportId
                        builtinReport.ConnectionMGRObject = _connectionManager
                        builtinReport.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                        builtinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        builtinReport.SelectedAceTypes = SelectedAceTypes
                        builtinReport.BasicPermissions = BasicPermissions
                        builtinReport.CommonPermissions = CommonPermissions
                        builtinReport.AdvancedPermissions = AdvancedPermissions
                        builtinReport.ReportName = ReportName
                        builtinReport.IsSearchReport = IsSearchReport
                        builtinReport.ExactPermissions = ExactPermissions
                        builtinReport.TimeStampName = _dataHandler.Gstr_TableTimeStamp
                        builtinReport.InheritanceMode = InheritanceMode
                        builtinReport.IsBasic = IsBasic
                        ' Interactive runs hand over the on-screen folder, processing and cancel
                        ' controls. Export runs, where windowHandle is 0, hand over the
                        ' PowerExport controls and no cancel control.
                        If windowHandle <> 0 Then
                            builtinReport.IsInteractive = "Y"
                            builtinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            builtinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            builtinReport.PermissionReportCancel = PermissionReportCancel
                        Else
                            builtinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            builtinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            builtinReport.IsInteractive = "N"
                        End If
                        ' IncludeFiles chooses whether the search covers files as well as folders.
                        If Not IncludeFiles Then
                            builtinReport.SearchSharedFolderPermissions(folders, folderFlags, folderLevels, tableNames(0), tableNames(1), includeSubFolders, folderDetailsList)
                        Else
                            builtinReport.SearchShareFilePermissions(folders, folderFlags, folderLevels, tableNames(0), tableNames(1), includeSubFolders, folderDetailsList)
                        End If
                    ElseIf IsSearchReport And IsAuditReport Then
                        builtinReport.AppPath = DatabaseHelpers.GStr_AppPath
                        builtinReport.ReportId = reportId
                        builtinReport.ConnectionMGRObject = _connectionManager
                        builtinReport.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                        builtinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        If windowHandle <> 0 Then
                            builtinReport.IsInteractive = "Y"
                            builtinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            builtinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            builtinReport.PermissionReportCancel = PermissionReportCancel
                        Else
                            builtinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            builtinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                            builtinReport.IsInteractive = "N"
                        End If
                        If Not IncludeFiles Then
                            builtinReport.SearchSharedFolderPermissions(folders, folderFlags, folderLevels, tableNames(0), tableNames(1), includeSubFolders, folderDetailsList)
                        Else
                            builtinReport.SearchShareFilePermissions(folders, folderFlags, folderLevels, tableNames(0), tableNames(1), includeSubFolders, folderDetailsList)
                        End If
                    End If
                ElseIf objectType = ObjectTypeEnum.ObjectTypeFiles Then
                    If Not IsSearchReport And Not (reportId = "Report215") And Not (reportId = "Report225") Then
                        reportResources.GetFilePermissions(folders, folderFlags, folderLevels, tableNames(0), tableNames(1), includeSubFolders)
                    Else
                        ' A fresh BuiltinReports replaces the instance made at the top, so this
                        ' file collection runs without the search filter properties.
                        builtinReport = New NTFSAuditorDataCom.BuiltinReports()
                        builtinReport.AppPath = DatabaseHelpers.GStr_AppPath
                        builtinReport.ReportId = reportId
                        builtinReport.ConnectionMGRObject = _connectionManager
                        builtinReport.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                        builtinReport.MainWindowHandle = PermissionsReportFolderNameWindowHandle
                        If windowHandle <> 0 Then
                            builtinReport.IsInteractive = "Y"
                            builtinReport.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            builtinReport.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            builtinReport.PermissionReportCancel = PermissionReportCancel
                        Else
                            builtinReport.IsInteractive = "N"
                            builtinReport.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            builtinReport.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        End If
                        builtinReport.GetShareFilePermissions(folders, folderFlags, folderLevels, tableNames(0), tableNames(1), includeSubFolders, folderDetailsList)
                    End If
                End If

                ' The SQL back end closes both recordsets and then the connection, except for the
                ' four listed report IDs.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL AndAlso Not (reportId = "Report214" Or reportId = "Report224" Or reportId = "Report215" Or reportId = "Report225") Then
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(rsShareProp)
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(rsShareSecurity)
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(connection)
                End If

                ' Status is written for each accepted folder in list order.
                For j = 0 To UBound(folders, 1)
                    If Trim(CStr(folders(j))) <> "" Then
                        statusKey = folders(j) & "|" & folderFlags(j) & "|" & folderLevels(j) & "|" & includeSubFolders
                        If _cancelTextBox IsNot Nothing Then
                            cancelText = _cancelTextBox.Text
                        End If
                        ' A non-empty cancel box means the run was canceled. Its text becomes the
                        ' status of the current folder, stamped with the cancel time, and the loop
                        ' stops, so later folders get no status row. Otherwise the folder is
                        ' marked "D" with the finish time.
                        If _cancelTextBox IsNot Nothing AndAlso _cancelTextBox.Text <> "" Then
                            ' Times are formatted as two-digit day, short month name, year, then
                            ' 12-hour time with AM/PM.
                            cancelTime = DateTime.Now.ToString("dd MMM, yyyy hh:mm:ss tt")
                            Me.SetFolderPermissionReportStatus(statusKey, reportId, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName("."))), _cancelTextBox.Text, CurrentWindowHandle, cancelTime)
                            Exit For
                        End If
                        doneTime = DateTime.Now.ToString("dd MMM, yyyy hh:mm:ss tt")
                        Me.SetFolderPermissionReportStatus(statusKey, reportId, CStr(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName("."))), "D", CurrentWindowHandle, doneTime)
                    End If
                Next
            End If
        End With
' Releases the working arrays, both on normal completion and after the error handler.
ExitPoint:
        folders = Nothing
        folderLevels = Nothing
        folderFlags = Nothing
        tableNames = Nothing
        Exit Sub
ErrorHandler:
        ' The log entry names the object type, and Report213 folder runs get the builtin report
        ' label. Errors with any other object type are not logged before resuming.
        If objectType = ObjectTypeEnum.ObjectTypeFolders Then
            If reportId = "Report213" Then
                NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
            Else
                NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - Folder")
            End If
        ElseIf objectType = ObjectTypeEnum.ObjectTypeFiles Then
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "SearchSharedFolderPermissions - File")
        End If
        Resume ExitPoint
    End Sub

End Class
