' Collects folder or file permission data for one report and records a per-folder status for it.
' When asked, it first empties each table listed in Tables and the report's status row. It then
' reads options and the previous status for each non-blank folder, and asks whether to refresh
' after a canceled run. Accepted folders go into four parallel arrays. Those arrays drive either a
' late-bound "NTFSSecurityAuditorRPT.Resources" component or a BuiltinReports instance, chosen by
' ObjectType and ReportId. Finally each folder gets a status entry: the cancel text, or "D".
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports App.SystemReport
Imports NTFSAuditorDataCom
Partial Public Class Reports

    Private Sub CollectReportPermissions(ByRef ReportId As String, ByRef WindowHandle As Integer, ByRef ClearPrevious As Boolean, ByRef ObjectType As ObjectTypeEnum, Optional ByRef Folders As Object = Nothing, Optional ByRef CancelText As String = Nothing)
        ' Any runtime error jumps to the handler, which logs it and resumes at the exit label, so
        ' no error reaches the caller.
        On Error GoTo CollectReportPermissions_Error
        Dim IncludeSub As Boolean
        Dim CancelStatus As Boolean
        Dim l_Response As System.Windows.Forms.DialogResult
        Dim iX As Short
        Dim iY As Short
        Dim iRows As Short
        Dim iRow As Short
        Dim TempStr As String
        Dim FileStatus As String
        Dim FolderCount As Short
        Dim i As Short
        Dim BuiltinFSReports As BuiltinReports
        Dim ReportResources As Object
        Dim RSPermissions As Object
        Dim RSProperties As Object
        Dim ConnectionObject As Object
        Dim EnumeratorName As String
        Dim Entry As String
        Dim varArr() As String
        FileStatus = ""
        TempStr = ""
        ' These untyped arrays grow one slot per accepted folder and stay parallel: index k in all
        ' four describes the same folder.
        Dim arrdataHolder()
        Dim arrSkipHolder()
        Dim arraclHolder()

        ' Only the SQL branch further down assigns the connection and both recordsets; the MDB
        ' path leaves them Nothing.
        ConnectionObject = Nothing

        RSProperties = Nothing
        RSPermissions = Nothing
        Dim arrHeaderHolder()
        Dim CurrentDate As Date
        Dim FormattedCurrentDate As String
        Dim CurrStatusEndDate As Date
        Dim FormattedCurrEndDate As String
        With _dataHandler
            .GGrid.ColumnCount = 0
            EnumeratorName = .DbName("Enumerator")
            ' The deletes below never use iX, so the folder loop only decides whether they run.
            ' They need at least one non-blank folder, and they repeat once per such folder. The
            ' tblStatus delete sits inside the table loop, so it also repeats once per table.
            If ClearPrevious Then
                ' For the MDB file, IsMDB is set True below. Any other value takes the
                ' SQL path here.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ' IsArray(Nothing) is False, so the non-short-circuiting And still rejects a
                    ' missing argument without touching UBound.
                    If Not IsNothing(Folders) And IsArray(Folders) Then
                        For iX = 0 To UBound(Folders)
                            If Trim(Folders(iX)) <> "" Then
                                For i = 0 To UBound(Tables)
                                    'Delete all Records for this table
                                    DatabaseHelpers.Zap(Tables(i), .DbName("."), "")
                                    DatabaseHelpers.Zap("tblStatus", .DbName("."), "ReportName = " & DatabaseHelpers.Quotes(ReportId))
                                Next
                            End If
                        Next
                    End If
                Else
                    If Not IsNothing(Folders) And IsArray(Folders) Then
                        For iX = 0 To UBound(Folders)
                            If Trim(Folders(iX)) <> "" Then
                                For i = 0 To UBound(Tables)
                                    'Delete all Records for this table
                                    DatabaseHelpers.ZapSQLTable(Tables(i), "NTFSSecurityAuditor-" & My.Computer.Name, "")
                                    ' The SQL path names the database "NTFSSecurityAuditor-" plus
                                    ' the machine name. It prefixes the status table with
                                    ' Gstr_TableTimeStamp inside brackets.
                                    DatabaseHelpers.ZapSQLTable("[" & _dataHandler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityAuditor-" & My.Computer.Name, "ReportName = " & DatabaseHelpers.Quotes(ReportId))
                                Next
                            End If
                        Next
                    End If
                End If
            End If
            iRows = 0
            iRow = 0
            If Not IsNothing(Folders) And IsArray(Folders) Then
                ' IIf evaluates both arguments, so DbName(".") and SingleSQLDbName(".") are both
                ' called; the backend only picks which result is passed. IncludeSub is assigned
                ' nowhere else here, so its later value comes from this call or stays False.
                LoadFolderPermissionOptions(IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), ReportId, IncludeSub, False, IncludeMembership, IncludeSID)
                For iX = 0 To UBound(Folders)
                    If Trim(Folders(iX)) <> "" Then
                        ' CancelStatus, FolderCount and TempStr for this folder are copied into
                        ' the arrays just below.
                        GetFolderOptionsForSharedFolder(Folders(iX), IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), ReportId, CancelStatus, FolderCount, TempStr)
                        ' Booleans concatenate as "True" or "False". For example, folder C:\Data
                        ' with CancelStatus False, FolderCount 12 and IncludeSub True gives
                        ' "C:\Data|False|12|True".
                        Entry = Folders(iX) & "|" & CancelStatus & "|" & FolderCount & "|" & IncludeSub
                        DatabaseHelpers.GetBuiltinReportStatus(Entry, ReportId, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), FileStatus, _dataHandler.Gstr_TableTimeStamp)

                        ' Only a stored status of "C" shows the prompt. l_Response is declared
                        ' once outside the loop, so an answer given for one folder is still held
                        ' when later folders show no prompt.
                        If FileStatus = "C" Then
                            l_Response = System.Windows.Forms.MessageBox.Show("The previous data collection was canceled." & Chr(13) & Chr(10) & "Do you want to refresh data ?", "NTFS Security Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        End If
                        ' With a window handle, Yes queues the folder. No leaves the Sub at once,
                        ' writing no status and skipping the exit-label cleanup. Every other case
                        ' queues the folder the same way as Yes: no prompt answered, or
                        ' WindowHandle zero or negative.
                        If l_Response = System.Windows.Forms.DialogResult.Yes And WindowHandle > 0 Then
                            iRows = iRows + 1
                            ' ReDim Preserve arr(n) gives indices 0..n, so slot iRows-1 is filled
                            ' and the top slot stays empty. After two folders each array holds 0
                            ' and 1 filled and 2 blank. The status loop at the end skips that
                            ' blank header.
                            ReDim Preserve arrHeaderHolder(iRows)
                            arrHeaderHolder(iRows - 1) = Folders(iX)
                            ReDim Preserve arrdataHolder(iRows)
                            arrdataHolder(iRows - 1) = CancelStatus
                            ReDim Preserve arrSkipHolder(iRows)
                            arrSkipHolder(iRows - 1) = FolderCount
                            ReDim Preserve arraclHolder(iRows)
                            arraclHolder(iRows - 1) = TempStr
                        ElseIf l_Response = System.Windows.Forms.DialogResult.No And WindowHandle > 0 Then
                            Exit Sub
                        Else
                            iRows = iRows + 1
                            ReDim Preserve arrHeaderHolder(iRows)
                            arrHeaderHolder(iRows - 1) = Folders(iX)
                            ReDim Preserve arrdataHolder(iRows)
                            arrdataHolder(iRows - 1) = CancelStatus
                            ReDim Preserve arrSkipHolder(iRows)
                            arrSkipHolder(iRows - 1) = FolderCount
                            ReDim Preserve arraclHolder(iRows)
                            arraclHolder(iRows - 1) = TempStr

                        End If
                    End If

                Next

            End If
            ' Nothing is created or collected when every folder was blank or Folders was not an
            ' array.
            If iRows > 0 Then
                'Initialize the Reports Objects
                ReportResources = CreateObject("NTFSSecurityAuditorRPT.Resources")
                'Register the Reports Objects in the WINDOW that is
                'Calling this function so the REPORT Runner (BUILTIN Reports) knows where
                'To sent the Current status
                ReportResources.WndHandle = WindowHandle
                ReportResources.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                'It will need to know WHERE the Database
                ReportResources.DBFileName = .DbName(".")
                'And WHERE (what ReportID) to store results
                ReportResources.ReportID = ReportId

                ' These handles tell the component where to send progress, the folder being
                ' processed and the cancel state.
                ReportResources.ReportStatusWndHandle = PermissionsReportStatusWindowHandle 'got the main window handle
                ReportResources.FolderNameWndHandle = PermissionsReportFolderNameWindowHandle 'got the main window handle
                ReportResources.ReportCancelStatus = PermissionsReportCancelWindowHandle
                'Call The DataGathering ROUTINES
                varArr = VB6.CopyArray(Tables)

                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    ReportResources.IsMDB = False
                    ' "Where 1=2" returns no rows but carries the table's columns, giving an empty
                    ' recordset to add rows to. If this fails the Sub exits before anything is
                    ' collected.
                    If NTFSAuditorCommon.mGlob.GetSQLRecordSet(ConnectionObject, RSProperties, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from " & varArr(0) & " Where 1=2") = False Then
                        Exit Sub
                    End If
                    ' If the second open fails, the first recordset and the connection are closed
                    ' before leaving.
                    If NTFSAuditorCommon.mGlob.GetSQLRecordSet(ConnectionObject, RSPermissions, "NTFSSecurityAuditor-" & My.Computer.Name, "Select * from " & varArr(1) & " Where 1=2") = False Then
                        NTFSAuditorCommon.mGlob.CloseRecordsetEx(RSProperties)
                        NTFSAuditorCommon.mGlob.CloseDBConnectionEx(ConnectionObject)
                        Exit Sub
                    End If
                    ReportResources.rsShareProp = RSProperties
                    ReportResources.rsShareSecurity = RSPermissions
                ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    ReportResources.IsMDB = True
                End If

                ' Runs once per call with the whole header list, before either collector starts.
                PurgeReportEntries(ReportId, arrHeaderHolder, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")))

                If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then
                    ' These four report IDs go to BuiltinReports; any other folder report goes to
                    ' the component. The inner test below repeats this condition, so it always
                    ' holds when reached.
                    If ReportId <> "Report214" And ReportId <> "Report224" And ReportId <> "Report211" And ReportId <> "Report222" Then
                        ReportResources.GetFolderPermissions(arrHeaderHolder, arrdataHolder, arrSkipHolder, varArr(0), varArr(1), IncludeSub)
                    Else
                        If ReportId = "Report214" Or ReportId = "Report224" Or ReportId = "Report211" Or ReportId = "Report222" Then

                            ' The instance takes its database access from _connectionManager and
                            ' the table prefix from TimeStampName. It also gets the membership and
                            ' SID flags set by the options load.
                            BuiltinFSReports = New BuiltinReports
                            BuiltinFSReports.AppPath = DatabaseHelpers.GStr_AppPath
                            BuiltinFSReports.ReportId = ReportId
                            BuiltinFSReports.ConnectionMGRObject = _connectionManager
                            BuiltinFSReports.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                            BuiltinFSReports.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
                            BuiltinFSReports.TimeStampName = _dataHandler.Gstr_TableTimeStamp
                            BuiltinFSReports.IncludeMembership = IncludeMembership
                            BuiltinFSReports.IncludeSID = IncludeSID
                            ' A nonzero handle means interactive mode with the form's text boxes
                            ' and cancel control. Zero selects the PowerExport text boxes instead.
                            ' The prompt check above tests for greater than zero, so a negative
                            ' handle is queued without the No exit yet runs interactive here.
                            If WindowHandle <> 0 Then

                                BuiltinFSReports.IsInteractive = "Y"
                                BuiltinFSReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                                BuiltinFSReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                                BuiltinFSReports.PermissionReportCancel = PermissionReportCancel

                            Else
                                'PowerEXport Changes
                                BuiltinFSReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                                BuiltinFSReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                                BuiltinFSReports.IsInteractive = "N"
                            End If

                            ' Both builtin folder calls also receive arraclHolder, the TempStr
                            ' values read per folder, which the component path never gets.
                            If ReportId = "Report214" Or ReportId = "Report224" Then

                                BuiltinFSReports.GetShareFolderPermissions(arrHeaderHolder, arrdataHolder, arrSkipHolder, varArr(0), varArr(1), IncludeSub, arraclHolder)
                            Else
                                If ReportId = "Report211" Or ReportId = "Report222" Then

                                    BuiltinFSReports.GetSharesPermissionsForFolders(arrHeaderHolder, arrdataHolder, arrSkipHolder, varArr(0), varArr(1), IncludeSub, arraclHolder)

                                End If
                            End If

                        End If
                    End If
                ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then
                    ' The file branch mirrors the folder branch for its own four report IDs. The
                    ' Else needs no re-test, and one of its two inner calls always runs.
                    If ReportId <> "Report215" And ReportId <> "Report225" And ReportId <> "Report212" And ReportId <> "Report223" Then

                        ReportResources.GetFilePermissions(arrHeaderHolder, arrdataHolder, arrSkipHolder, varArr(0), varArr(1), IncludeSub)

                    Else
                        BuiltinFSReports = New BuiltinReports
                        BuiltinFSReports.AppPath = DatabaseHelpers.GStr_AppPath
                        BuiltinFSReports.ReportId = ReportId
                        BuiltinFSReports.ConnectionMGRObject = _connectionManager
                        BuiltinFSReports.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityAuditorErrorLog.Log"
                        BuiltinFSReports.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
                        BuiltinFSReports.TimeStampName = _dataHandler.Gstr_TableTimeStamp
                        BuiltinFSReports.IncludeMembership = IncludeMembership
                        BuiltinFSReports.IncludeSID = IncludeSID
                        If WindowHandle <> 0 Then

                            BuiltinFSReports.IsInteractive = "Y"
                            BuiltinFSReports.PermissionReportFolderTexboxORG = PermissionReportFolderTexbox
                            BuiltinFSReports.PermissionReportFolderProcessingTexboxORG = PermissionReportFolderProcessingTexbox
                            BuiltinFSReports.PermissionReportCancel = PermissionReportCancel

                        Else
                            BuiltinFSReports.IsInteractive = "N"
                            BuiltinFSReports.PermissionReportFolderProcessingTexboxORG_PowerExport = PermissionReportFolderProcessingTexbox_PowerExport
                            BuiltinFSReports.PermissionReportFolderTexboxORG_PowerExport = PermissionReportFolderTexbox_PowerExport
                        End If

                        If ReportId = "Report215" Or ReportId = "Report225" Then

                            BuiltinFSReports.GetShareFilePermissions(arrHeaderHolder, arrdataHolder, arrSkipHolder, varArr(0), varArr(1), IncludeSub, arraclHolder)
                        Else
                            If ReportId = "Report212" Or ReportId = "Report223" Then

                                BuiltinFSReports.GetSharePermisisonsForFiles(arrHeaderHolder, arrdataHolder, arrSkipHolder, varArr(0), varArr(1), IncludeSub, arraclHolder)

                            End If
                        End If


                    End If
                End If

                ' Only the SQL backend opened these.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(RSProperties)
                    NTFSAuditorCommon.mGlob.CloseRecordsetEx(RSPermissions)
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(ConnectionObject)
                End If


                ' The loop covers the blank top slot as well; the Trim test skips it.
                For iY = 0 To UBound(arrHeaderHolder)
                    If Trim(arrHeaderHolder(iY)) <> "" Then

                        ' This rebuilds the same pipe format as the earlier status lookup, from
                        ' the values stored for this folder.
                        Entry = arrHeaderHolder(iY) & "|" & arrdataHolder(iY) & "|" & arrSkipHolder(iY) & "|" & IncludeSub

                        ' CancelText is ByRef, so the caller receives the box's text even when it
                        ' is empty.
                        If Not _cancelTextBox Is Nothing Then
                            CancelText = _cancelTextBox.Text

                        End If
                        ' Non-empty cancel text is stored as this folder's status with the current
                        ' time, and the loop stops, so later folders get no status row. Empty text
                        ' marks each queued folder "D".
                        If _cancelTextBox IsNot Nothing AndAlso _cancelTextBox.Text <> "" Then
                            CurrentDate = Date.Now
                            ' The format gives a two-digit day, abbreviated month, a comma, a
                            ' four-digit year and a 12-hour time with AM/PM. Month and designator
                            ' names follow the current culture.
                            FormattedCurrentDate = CurrentDate.ToString("dd MMM, yyyy hh:mm:ss tt")
                            SetFolderPermissionReportStatus(Entry, ReportId, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), _cancelTextBox.Text, CurrentWindowHandle, FormattedCurrentDate)

                            Exit For
                        Else
                            CurrStatusEndDate = Date.Now
                            FormattedCurrEndDate = CurrStatusEndDate.ToString("dd MMM, yyyy hh:mm:ss tt")
                            SetFolderPermissionReportStatus(Entry, ReportId, IIf(NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), "D", CurrentWindowHandle, FormattedCurrEndDate)
                        End If
                    End If
                Next
            End If
        End With

' This label is reached by normal completion or through Resume from the handler. The Exit Sub
' statements in the prompt and recordset-open checks bypass it.
CollectReportPermissions_Exit:
        arrHeaderHolder = Nothing
        arrSkipHolder = Nothing
        arrdataHolder = Nothing
        varArr = Nothing
        Exit Sub

CollectReportPermissions_Error:
        ' The log context depends on ObjectType. Report213 gets its own label among folder
        ' reports, and an ObjectType that is neither folders nor files logs nothing.
        If ObjectType = ObjectTypeEnum.ObjectTypeFolders Then
            If ReportId = "Report213" Then
                NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folders-GetFolderPermissions(Builtin Report)")
            Else
                NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - Folder")
            End If
        ElseIf ObjectType = ObjectTypeEnum.ObjectTypeFiles Then
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "CollectSharedFolderPermissions - File")

        End If
        ' Resume clears the error and continues at the exit label, so the arrays are released
        ' after a failure too.
        Resume CollectReportPermissions_Exit
    End Sub

End Class
