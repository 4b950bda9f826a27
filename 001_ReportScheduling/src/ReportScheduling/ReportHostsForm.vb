' Shows what a report or task was set up to cover, read back from the schedule database: either
' hosts and domains, shared folders, or user and group accounts. The caller sets the public fields
' and shows the form. Load sizes the form and sets its title from gCurrentAction. The first
' Activated picks the MDB or SQL store and calls the matching loader. Each loader builds the grid
' columns with AddColsTOGridHeaders, opens a connection and recordset through that back end's
' helpers, adds one row per record and closes them, with window redraw locked meanwhile. For host
' selection the grid may instead hold a single scan-profile row, whose link cell (tracked in
' mintLinkColumn) opens a preview of the profile when clicked.
Option Strict Off
Option Explicit On
Imports NTFSAuditorCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support
Namespace ReportScheduling
Friend Class ReportHostsForm
	Inherits System.Windows.Forms.Form
	
	'
	'*******************************************************************************************
	'Module :       frmReportHosts
	'
	'Purpose : This dialog is to show the list of Hosts(PCs/servers).
	'*******************************************************************************************
	
    Private Const MODULE_NAME As String = "NTFSAUDITOR-Main-frmReportHosts"
	
	
	'constant has two columns (Domain Name and Host Name)
    Const NO_OF_COLS As Short = 2
    Const MAX_COLS As Short = 250
	'Maximum no of contol columns
    Const COLUMN_HEADERS As String = "Domain Name" & vbTab & "Server Name"

	''' <summary>
	''' Public fields the caller sets before showing the form. Load reads gCurrentAction,
	''' gstrReportID and gstrReportTitle, and Activated reads all of them, so changing them after
	''' the first activation does not change what is listed.
	''' </summary>
	Public gstrReportTitle As String
	Public gstrReportID As String
    Public gstrTaskName As String
    Public gTaskType As NTFSAuditorCommon.mGlob.TaskTypeEnum
    ''' <summary>
    ''' When True, the lists are read from the TempScheduleInfo store and the host queries drop
    ''' their TaskName filter, matching on the report ID alone.
    ''' </summary>
    Public gblnIsForSchdule As Boolean
    ''' <summary>
    ''' Chooses which list the dialog shows. Load sets the title and layout from it, and Activated
    ''' picks the loader from it.
    ''' </summary>
    Public gCurrentAction As NTFSAuditorCommon.SearchInfo.PowerExportActionEnum
    ''' <summary>
    ''' Set in Activated only for built-in tasks. When True, FillGroupDetailGrid cuts the grid to
    ''' the single Domain Name column. Load resets it to False.
    ''' </summary>
    Private mblnIsOnlyDomainReport As Boolean
    ''' <summary>
    ''' Guards Activated so the database is read only on the first activation; later activations
    ''' return at once.
    ''' </summary>
    Private mblnIsActivated As Boolean
    Private mObjectType As NTFSAuditorCommon.mVariables.ObjectTypeEnum
    ''' <summary>
    ''' Height of the window frame and title bar in twips (window height minus client height), added
    ''' back whenever the form is resized around cmdClose.
    ''' </summary>
    Private mintExtraHeight As Integer
    Const MIN_TASK_DLG_HEIGTH As Short = 1750
    ''' <summary>
    ''' Index of the column whose cells act as a hyperlink. The value -1, set in Load, means no
    ''' column matches, so clicks and cursor changes do nothing until a scan-profile row is added.
    ''' </summary>
    Private mintLinkColumn As Short
	
	''' <summary>
	''' Colours a cell blue and underlines it to mark it as a link. It acts only when RecordNo is at
	''' or past the last row and ColNo at or past the last column, so only the bottom-right cell is
	''' styled; LoadAppliedScanProfileForReport passes exactly that cell.
	''' </summary>
	Private Sub ShowColumnCellUnderLine(ByVal RecordNo As Short, ByVal ColNo As Short)
		
		'Purpose: Shows Selected Cell of the Flex Grid With Underline font(to indicate hyper link)
		
		If flxHosts.RowCount - 1 <= RecordNo Then
			
            If flxHosts.ColumnCount - 1 <= ColNo Then
                Dim colCount As Short
                colCount = flxHosts.ColumnCount - 1
                flxHosts.Rows(RecordNo).Cells(ColNo).Style.ForeColor = System.Drawing.Color.Blue
                flxHosts.Rows(RecordNo).Cells(ColNo).Style.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Underline)
            End If
        End If
		
	End Sub
	
    ''' <summary>
    ''' Chooses between a host list and a scan-profile row. GetReportHostInputOption returns a code
    ''' and fills strFormula and objAppliedScanProfile. Code 0 means explicit hosts or domains, so
    ''' two headed columns are made and FillGroupDetailGrid fills them. Code 1 means a scan profile
    ''' was applied, and the three-argument overload shows it. Any other code leaves the grid with
    ''' no columns.
    ''' </summary>
    Private Sub LoadAppliedScanProfileForReport(ByRef strDBPath As String, ByRef strTaskName As String, ByRef pblnSchedule As Boolean, ByRef strReportID As String, ByRef blnGrouped As Boolean, ByVal strTableName As String)

        'Purpose: Loads group applied to report

        Dim nResult As Short
        Dim objAppliedScanProfile As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum

        Dim strFormula As String = String.Empty

        ' Scheduled reports pass Nothing for the task name, so the lookup keys on the report ID
        ' alone.
        If pblnSchedule Then
            nResult = DatabaseHelper.GetReportHostInputOption(strReportID, Nothing, pblnSchedule, strFormula, objAppliedScanProfile)
        Else
            nResult = DatabaseHelper.GetReportHostInputOption(strReportID, strTaskName, pblnSchedule, strFormula, objAppliedScanProfile)
        End If

        If nResult = 0 Then
            AddColsTOGridHeaders(True, COLUMN_HEADERS)

            Call FillGroupDetailGrid(strDBPath, strTaskName, strReportID, blnGrouped, strTableName)
            Exit Sub
        ElseIf nResult = 1 Then
            LoadAppliedScanProfileForReport(strReportID, strFormula, objAppliedScanProfile)
        End If
    End Sub

    ''' <summary>
    ''' Adds one row: the applied profile in column 0 and "Click here to preview" in the last
    ''' column. That cell is styled as a link and its column is stored in mintLinkColumn, so
    ''' flxHosts_CellContentClick can preview the profile named in column 0.
    ''' </summary>
    Private Sub LoadAppliedScanProfileForReport(ByRef strReportID As String, ByRef strFormula As String, ByRef objAppliedScanProfile As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)

        'Purpose: Shows the scan profile applied to report

        On Error GoTo ErrHandler

        ' Replaces any earlier headers; the column count falls back to the default of 2.
        AddColsTOGridHeaders(True, "Applied Scan Profile" & vbTab & "Servers/Domains")

        flxHosts.RowCount += 1
        flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strFormula
        flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = "Click here to preview"

        ShowColumnCellUnderLine(flxHosts.RowCount - 1, flxHosts.ColumnCount - 1)

        ' Must name the same column styled above, because the click and mouse-move handlers
        ' compare against it.
        mintLinkColumn = flxHosts.ColumnCount - 1
        Exit Sub
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAppliedScanProfileForReport")
    End Sub

    ''' <summary>
    ''' Fills the two host columns from the Src Name values in tblSchedules for the report. Each
    ''' record gives zero or more rows, depending on its form and on the task type. flg records
    ''' whether any row needed the second column. At the end the column count is cut to 1 where the
    ''' second column is not wanted. The headers must already exist, since this method only changes
    ''' the column count.
    ''' </summary>
    Private Sub FillGroupDetailGrid(ByRef strDBPath As String, ByRef strTaskName As String, ByRef strReportID As String, ByRef blnGrouped As Boolean, ByVal strTableName As String)

#If OPTEXPRESS = 0 Then
        Dim intCount As Short
        Dim rsFillGroupDetail As Object = Nothing
        Dim CntConnectionID As Boolean = False
        Dim strSQLStatement, strSQLDomains As String
        Dim connection As Object = Nothing
        Dim Rst As Object = Nothing
        Dim blnOpenRecordSet As Boolean = False
        Dim blnOpenRecordSetDomain As Boolean = False
        Dim flg As Boolean = False
        Dim strDomainName As String

        Dim strDestDomainName As String
        Dim strLocalComputerName As String
        Dim intScanOption As Short

        Dim strFolderDetailTableName As String
        Dim strSearchFolderDetailTableName As String

        On Error GoTo ErrHandler

        ' Suspends redraw of the form while rows are added. Both the normal exit and the error
        ' path call LockWindowUpdate(0) to release it.
        Call DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

        ' strTableName is a non-empty prefix only on the SQL back end. Scheduled reports match on
        ' [STab] alone; task reports also match TaskName. Values pass through Quotes before being
        ' joined into the SQL.
        If gblnIsForSchdule Then
            strSQLStatement = "Select [Src Name]" & ",[RLevel]" & ", [STab]" & " from [" & strTableName & "tblSchedules] where [STab] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        Else
            strSQLStatement = "Select [Src Name]" & ",[RLevel]" & ", [STab]" & " from [" & strTableName & "tblSchedules] where TaskName=" & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " and [STab] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        End If

        ' Each back end has its own open, recordset and close helpers, and the same
        ' BackEndDatabase check is repeated at every step, so a connection or recordset is closed
        ' by the helper family that opened it.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            connection = CreateObject("ADODB.Connection")
            CntConnectionID = NTFSAuditorCommon.mGlob.OpenConnection(connection, strDBPath)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            CntConnectionID = DatabaseHelper.OpenDBConnectionEx(connection, strDBPath)

        End If

        ' If the connection does not open, no rows are read, but the column count is still set
        ' below.
        If CntConnectionID Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rsFillGroupDetail = CreateObject("ADODB.Recordset")
                blnOpenRecordSet = NTFSAuditorCommon.mGlob.OpenRecordSet(rsFillGroupDetail, strSQLStatement, connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpenRecordSet = mGlob.OpenRecordsetEx(connection, rsFillGroupDetail, strSQLStatement)
            End If

            If blnOpenRecordSet Then

    
                Do While Not rsFillGroupDetail.EOF

                    ' A Src Name with a backslash holds a domain and a computer. The first
                    ' character is skipped, the text up to the first backslash is the domain
                    ' (held in strLocalComputerName) and the rest the computer: "DCORP\SRV1"
                    ' gives "CORP" and "SRV1". A backslash in first position makes the Mid
                    ' length -1, and Mid raises an error.
                    If InStr(rsFillGroupDetail("Src Name").value, "\") Then
                        strLocalComputerName = Mid(rsFillGroupDetail("Src Name").value, 2, InStr(rsFillGroupDetail("Src Name").value, "\") - 2)
                        strDestDomainName = Mid(rsFillGroupDetail("Src Name").value, InStr(rsFillGroupDetail("Src Name").value, "\") + 1)

                        flg = True

                        flxHosts.RowCount += 1

                        flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strLocalComputerName
                        flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = strDestDomainName

                    Else
                        ' Without a backslash the Src Name is a domain; what is shown for it
                        ' depends on the task type and the report ID.
                        strDomainName = rsFillGroupDetail("Src Name").value

                        If gTaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard Then

                            ' Splits the report ID at its first hyphen, so "domains-summary" gives
                            ' "domains" and "summary". An ID without a hyphen gives Mid a length
                            ' of -1, which raises an error and ends in ErrHandler.
                            strFolderDetailTableName = Mid(strReportID, 1, InStr(strReportID, "-") - 1)
                            strSearchFolderDetailTableName = Mid(strReportID, InStr(strReportID, "-") + 1)

                            ' Only the three domain reports, matched case-insensitively, look up
                            ' how the domain was scanned. Other Standard reports show the domain
                            ' name alone in column 0.
                            If LCase(strReportID) = "domains-summary" Or LCase(strReportID) = "domains-shares" Or LCase(strReportID) = "domains-applications" Then

                                If gblnIsForSchdule Then
                                    intScanOption = DatabaseHelper.GetDomainScanOption(strDomainName, strReportID, "", gblnIsForSchdule)
                                Else
                                    intScanOption = DatabaseHelper.GetDomainScanOption(strDomainName, strReportID, strTaskName, gblnIsForSchdule)
                                End If

                                ' A scan option of 0 means the whole domain, shown as "All
                                ' Servers". Any other value lists the individual hosts saved in
                                ' tblDomainSummaryHostsList for that domain, and for the task too
                                ' when not scheduled.
                                If intScanOption = 0 Then
                                    flxHosts.RowCount += 1
                                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strDomainName
                                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = "All Servers"

                                Else

                                    ' Set even if the host query returns no rows, so the second
                                    ' column is kept.
                                    flg = True

                                    If gblnIsForSchdule Then
                                        strSQLDomains = "Select * from [" & strTableName & "tblDomainSummaryHostsList] where [Domain Name] = " & NTFSAuditorCommon.mGlob.Quotes(strDomainName)
                                    Else
                                        strSQLDomains = "Select * from [" & strTableName & "tblDomainSummaryHostsList] where [Domain Name] = " & NTFSAuditorCommon.mGlob.Quotes(strDomainName) & " and [TaskName]=" & NTFSAuditorCommon.mGlob.Quotes(strTaskName)
                                    End If

                                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                        Rst = CreateObject("ADODB.Recordset")
                                        ' The inner recordset shares the outer connection, is read
                                        ' forward-only, and is closed before the outer loop moves
                                        ' to its next record.
                                        blnOpenRecordSetDomain = NTFSAuditorCommon.mGlob.OpenRecordSet(Rst, strSQLDomains, connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
                                    Else
                                        blnOpenRecordSetDomain = mGlob.OpenRecordsetEx(connection, Rst, strSQLDomains)
                                    End If

                                    If blnOpenRecordSetDomain Then

                                        Do While Not Rst.EOF

                                            ' Overwrites strDomainName with the table's Domain
                                            ' Name, which the query already matched against the
                                            ' outer domain.
                                            strDomainName = Rst("Domain Name").value
                                            strDestDomainName = Rst("Host Name").value

                                            flxHosts.RowCount += 1
                                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strDomainName
                                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = strDestDomainName

                                            Rst.MoveNext()
                                        Loop

                                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                            NTFSAuditorCommon.mGlob.CloseRecordset(Rst, True)
                                        Else
                                            DatabaseHelper.CloseRecordsetEx(Rst)
                                        End If

                                    End If

                                End If
                            Else

                                flxHosts.RowCount += 1
                                flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strDomainName

                            End If

                        Else
                            ' Task types other than Standard always show the domain with "All
                            ' Servers". For built-in tasks the second column is still removed
                            ' below when mblnIsOnlyDomainReport is True.
                            flxHosts.RowCount += 1
                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strDomainName
                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = "All Servers"
                        End If

                    End If
                    rsFillGroupDetail.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(rsFillGroupDetail, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(rsFillGroupDetail)
                End If

            End If 'blnOpenrecordset


            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                DatabaseHelper.CloseDBConnectionEx(connection)
            End If

        End If ' CntID

        ' Final column count: 2 by default, 1 for a built-in report that is domain-only, and 1 for
        ' a Standard task when no row set flg. For example, a Standard "domains-summary" report
        ' whose domains all have scan option 0 never sets flg, so column 1, with its "All Servers"
        ' cells, is removed.
        intCount = 2

        If gTaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin Then
            If mblnIsOnlyDomainReport Then
                intCount = 1
            End If
        ElseIf gTaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard Then
            If flg = False Then
                intCount = 1
            End If
        End If

        ' Passing False changes only the column count, so the headers set by
        ' LoadAppliedScanProfileForReport stay. Lowering ColumnCount to 1 removes the second
        ' column together with its cell values.
        AddColsTOGridHeaders(False, COLUMN_HEADERS, intCount)

        Call DatabaseHelper.LockWindowUpdate(0)
        Exit Sub

' Logs the error, then Resume clears it and jumps to CloseObjects, which closes whatever the flags
' show was opened. The final column-count step is skipped on this path, so the grid keeps its two
' columns.
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FillGroupDetailGrid")
        Resume CloseObjects
CloseObjects:
        ' Errors during cleanup are ignored, so every close and the redraw release are attempted.
        On Error Resume Next
        If blnOpenRecordSetDomain Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseRecordset(Rst, True)
            Else
                DatabaseHelper.CloseRecordsetEx(Rst)
            End If
        End If
        If blnOpenRecordSet Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseRecordset(rsFillGroupDetail, True)
            Else
                DatabaseHelper.CloseRecordsetEx(rsFillGroupDetail)
            End If
        End If
        If CntConnectionID Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                DatabaseHelper.CloseDBConnectionEx(connection)
            End If
        End If


        Call DatabaseHelper.LockWindowUpdate(0)


#End If


    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Fills the grid on the first activation only, after Load has set the layout. The loader is
    ''' chosen by gCurrentAction; a value that matches none of the three branches leaves the grid
    ''' empty.
    ''' </summary>
    Private Sub frmReportHosts_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        Dim dbPath As String = String.Empty

        If mblnIsActivated Then Exit Sub
        Dim blnIsShowOnlyNetshareEnabled, blnIsTrusteesIncluded, blnShowOnlyLocalGroup As Boolean
        blnIsShowOnlyNetshareEnabled = False
        blnIsTrusteesIncluded = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Set before any loading, so later activations return at once even if this load stops
        ' part-way.
        mblnIsActivated = True
        Me.Refresh()
        Dim strTableName As String = String.Empty
        Dim oDocRpt As Object

        ' For built-in tasks, a report object from NTFSAuditorManager answers whether the report
        ' is domain-only. It is given the shared data handler, whose GStr_Tab is set to the report
        ' ID before the question is asked. The answer must be known before FillGroupDetailGrid
        ' runs, since that method reads it when setting the column count.
        If gTaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin Then

            oDocRpt = New NTFSAuditorManager.Reports


            oDocRpt.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            StartupHelpers.GObj_DataHandler.GStr_Tab = gstrReportID

            mblnIsOnlyDomainReport = oDocRpt.IsOnlyDomainReport(gstrReportID)

            oDocRpt = Nothing

        End If

        ' Scheduled dialogs read the TempScheduleInfo store, others the Schedule store. Only the
        ' BackEndDatabase SQL branch sets strTableName; with MDB it stays empty and the queries
        ' use bare table names.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If gblnIsForSchdule = True Then
                dbPath = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                dbPath = StartupHelpers.GObj_DataHandler.DbName("Schedule")
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If gblnIsForSchdule = True Then
                dbPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strTableName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            Else
                dbPath = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")
                strTableName = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
            End If
        End If

        ' All three loaders get the same dbPath and table prefix; the branches match the titles
        ' Load set.
        If gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            LoadAppliedScanProfileForReport(dbPath, gstrTaskName, gblnIsForSchdule, gstrReportID, mblnIsOnlyDomainReport, strTableName)
        ElseIf gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            GetFolderDetailsForReport(dbPath, gstrTaskName, gstrReportID, strTableName)

            ' The three Boolean variables are all False before this call and are then copied to
            ' check boxes by position: blnShowOnlyLocalGroup to chkHideIdenticalPermissions,
            ' blnIsTrusteesIncluded to chkIncludeMembership, and blnIsShowOnlyNetshareEnabled to
            ' chkIncludeSid.
            DatabaseHelper.GetFolderPermBuiltinReportLevelOptions(dbPath, gstrReportID, blnShowOnlyLocalGroup, strTableName, blnIsTrusteesIncluded, blnIsShowOnlyNetshareEnabled, "")


            chkHideIdenticalPermissions.CheckState = IIf(blnShowOnlyLocalGroup = True, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            chkIncludeMembership.CheckState = IIf(blnIsTrusteesIncluded = True, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            chkIncludeSid.CheckState = IIf(blnIsShowOnlyNetshareEnabled = True, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        ElseIf gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            Call LoadAccountsForReport(dbPath, gstrTaskName, gstrReportID, strTableName)
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Lays out the form before it is shown. It records the frame height, picks the title from
    ''' gCurrentAction, and resizes the form so it ends 60 twips below cmdClose. The permission
    ''' check box is shown only for shared-folder lists; otherwise cmdClose moves up to the check
    ''' box's position and the form shrinks.
    ''' </summary>
    Private Sub frmReportHosts_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The layout is worked out in twips. For example, a 3000-twip window with a 2500-twip
        ' client area gives 500 twips of frame and title bar.
        mintExtraHeight = VB6.PixelsToTwipsY(Me.Height) - VB6.PixelsToTwipsY(Me.ClientRectangle.Height)

        chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Unchecked

        cmdClose.Top = chkHideIdenticalPermissions.Top
        Me.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(cmdClose.Top) + VB6.PixelsToTwipsY(cmdClose.Height) + mintExtraHeight + 60)
        chkHideIdenticalPermissions.Visible = False
        lblHideIdenticalPerm.Visible = False
        chkHideIdenticalPermissions.Enabled = False

        chkHideIdenticalPermissions.Image = My.Forms.MainForm.img16by16.Images("checked")

        If gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            Me.Text = "Selected Servers/Domains"
        ElseIf gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            Me.Text = "Selected shared folders"


            ' The object type of the permission report picks the check-box wording. Any type other
            ' than folders or files keeps the label's design-time text.
            mObjectType = DatabaseHelper.GetPermReportObjectTypeForID(gstrReportID)

            If mObjectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders Then
                lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"
            ElseIf mObjectType = NTFSAuditorCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then
                lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"
            End If

            chkHideIdenticalPermissions.Visible = True
            lblHideIdenticalPerm.Visible = True
            ' Worked example: a check box at Top 1000 with Height 255 twips puts cmdClose at 1455.
            ' With a 375-twip button and 500 twips of frame, the form becomes 1455 + 375 + 500 +
            ' 60 = 2390 twips high.
            cmdClose.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(chkHideIdenticalPermissions.Top) + VB6.PixelsToTwipsY(chkHideIdenticalPermissions.Height) + 200)

            Me.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(cmdClose.Top) + VB6.PixelsToTwipsY(cmdClose.Height) + mintExtraHeight + 60)


        ElseIf gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            Me.Text = "Selected user/group accounts"
        End If

        ' Resets per-instance state, so Activated loads once and the domain-only flag starts
        ' False.
        mblnIsActivated = False
        mblnIsOnlyDomainReport = False

        txtReporName.Text = gstrReportTitle

        ' The grid has no columns until a loader calls AddColsTOGridHeaders, and no link column
        ' until a scan-profile row is added.
        flxHosts.ColumnCount = 0
        mintLinkColumn = -1
    End Sub

    ''' <summary>
    ''' Sets the grid to noOfCols columns. When isLayoutChange is True, it also turns on cell
    ''' wrapping and sets the headers from the tab-separated headers text, part i going to column i.
    ''' headers must not split into more parts than noOfCols, or Columns(intPos) is out of range;
    ''' fewer parts leave the later headers blank. With False, only the count changes and the
    ''' remaining headers are kept.
    ''' </summary>
    Private Sub AddColsTOGridHeaders(ByRef isLayoutChange As Boolean, Optional ByRef headers As String = COLUMN_HEADERS, Optional ByRef noOfCols As Short = NO_OF_COLS)

        Dim intPos As Short
        Dim arrTexData() As String = Nothing

        Dim flxGrid As System.Windows.Forms.DataGridView
        flxGrid = flxHosts

        ' Lowering ColumnCount removes columns from the end together with their cell values;
        ' raising it adds columns with no header text.
        flxGrid.ColumnCount = noOfCols

        If isLayoutChange Then
            flxGrid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            arrTexData = headers.Split(ControlChars.Tab)

            For intPos = 0 To arrTexData.GetLength(0) - 1
                flxGrid.Columns(intPos).HeaderText = arrTexData(intPos)
            Next
            Erase arrTexData
        End If

        flxGrid = Nothing
    End Sub

    ''' <summary>
    ''' Lists the account names saved for the report in tblAccountsList, one per row in a single
    ''' column. A task name that is empty or blank after Trim drops the TaskName filter, so only
    ''' ReportID is matched. As in FillGroupDetailGrid, the body compiles only when OPTEXPRESS is 0.
    ''' </summary>
    Private Sub LoadAccountsForReport(ByRef strDBPath As String, ByRef strTaskName As String, ByRef strReportID As String, ByVal strTableName As String)

#If OPTEXPRESS = 0 Then
        'Purpose: Loads Account selected for Reoprt

        Dim Rst As Object = Nothing
        Dim CntConnectionID As Boolean = False
        Dim connection As Object = Nothing
        Dim strSQLAccount As String
        Dim blnOpenRecordSetAccount As Boolean = False

        On Error GoTo ErrHandler

        ' The column is set before reading, so its header shows even when the query fails or
        ' returns nothing.
        AddColsTOGridHeaders(True, "Account Name", 1)

        Call DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

        If Len(Trim(strTaskName)) <> 0 Then
            strSQLAccount = "Select [Account Name] from [" & strTableName & "tblAccountsList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " And [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        Else

            strSQLAccount = "Select [Account Name] from [" & strTableName & "tblAccountsList] where [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            CntConnectionID = NTFSAuditorCommon.mGlob.OpenConnection(connection, strDBPath)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            CntConnectionID = DatabaseHelper.OpenDBConnectionEx(connection, strDBPath)
        End If

        If CntConnectionID Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Rst = CreateObject("ADODB.Recordset")
                blnOpenRecordSetAccount = NTFSAuditorCommon.mGlob.OpenRecordSet(Rst, strSQLAccount, connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpenRecordSetAccount = mGlob.OpenRecordsetEx(connection, Rst, strSQLAccount)
            End If

            If blnOpenRecordSetAccount Then
                Do While Not Rst.EOF

                    flxHosts.RowCount += 1
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = Rst("Account Name").Value

                    Rst.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(Rst, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(Rst)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                DatabaseHelper.CloseDBConnectionEx(connection)
            End If
        End If

        Call DatabaseHelper.LockWindowUpdate(0)
        Exit Sub

ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAccountsForReport")
        ' Cleanup here uses one combined helper for the recordset and connection, instead of the
        ' per-back-end closes used on the normal path.
        Resume CloseObjects
CloseObjects:
        On Error Resume Next
        NTFSAuditorCommon.mGlob.CloseRecordsetAndConnection(Rst, connection)
        Call DatabaseHelper.LockWindowUpdate(0)
#End If

    End Sub

    ''' <summary>
    ''' Lists the shared folders saved for the report in three columns: the path, the raw Include
    ''' subfolders value, and a text for the folder level. The TaskName filter is dropped when the
    ''' task name is blank, as in LoadAccountsForReport. This method has no OPTEXPRESS guard, so it
    ''' always compiles.
    ''' </summary>
    Private Sub GetFolderDetailsForReport(ByRef strDBPath As String, ByRef strTaskName As String, ByRef strReportID As String, ByVal strTableName As String)

        'Purpose: Loads shared folders selected for Report

        Dim Rst As Object = Nothing
        Dim CntConnectionID As Boolean = False
        Dim connection As Object = Nothing
        Dim strSQLFolders As String
        Dim blnOpenRecordSetAccount As Boolean = False

        On Error GoTo ErrHandler

        AddColsTOGridHeaders(True, "Folder Path" & vbTab & "Include sub-folders" & vbTab & "Folder level", 3)

        Call DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

        If Len(Trim(strTaskName)) <> 0 Then
            strSQLFolders = "Select [Folder Path],[Folder Level], [Include subFolders] from [" & strTableName & "tblSharedFoldersList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strTaskName) & " And [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        Else

            strSQLFolders = "Select [Folder Path],[Folder Level], [Include subFolders] from [" & strTableName & "tblSharedFoldersList] where [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        End If


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            connection = CreateObject("ADODB.Connection")
            CntConnectionID = NTFSAuditorCommon.mGlob.OpenConnection(connection, strDBPath)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            CntConnectionID = DatabaseHelper.OpenDBConnectionEx(connection, strDBPath)
        End If

        If CntConnectionID Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Rst = CreateObject("ADODB.Recordset")
                blnOpenRecordSetAccount = NTFSAuditorCommon.mGlob.OpenRecordSet(Rst, strSQLFolders, connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnOpenRecordSetAccount = mGlob.OpenRecordsetEx(connection, Rst, strSQLFolders)
            End If

            If blnOpenRecordSetAccount Then
                Do While Not Rst.EOF

                    flxHosts.RowCount += 1
                    ' lblCaption is sized to the first column and given each folder path in turn,
                    ' so after the loop it holds the last path read.
                    lblCaption.Height = 15
                    lblCaption.Width = flxHosts.Columns(0).Width


                    lblCaption.Text = Rst("Folder Path").Value
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = Rst("Folder Path").Value
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = Rst("Include subfolders").Value


                    ' Folder-level text: subfolders included with level 3 shows 3, included with
                    ' level 0 shows "All", and not included shows "Not Applicable" whatever the
                    ' level.
                    If Rst("Include Subfolders").Value = True Then
                        If Rst("Folder Level").Value <> 0 Then
                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = Rst("Folder Level").Value
                        Else

                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = "All"
                        End If
                    Else

                        flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = "Not Applicable"
                    End If

                    Rst.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseRecordset(Rst, True)
                Else
                    DatabaseHelper.CloseRecordsetEx(Rst)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                NTFSAuditorCommon.mGlob.CloseConnection(connection)
            Else
                DatabaseHelper.CloseDBConnectionEx(connection)
            End If
        End If

        Call DatabaseHelper.LockWindowUpdate(0)
        Exit Sub

ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFolderDetailsForReport")
        Resume CloseObjects
CloseObjects:
        On Error Resume Next
        NTFSAuditorCommon.mGlob.CloseRecordsetAndConnection(Rst, connection)
        Call DatabaseHelper.LockWindowUpdate(0)

    End Sub


    ''' <summary>
    ''' Previews the scan profile when a link cell is clicked. Header clicks (row -1) are ignored.
    ''' The name is read from column 0 of the current row, which holds the applied profile written
    ''' by LoadAppliedScanProfileForReport. Errors, including any from the preview, are suppressed.
    ''' </summary>
    Private Sub flxHosts_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles flxHosts.CellContentClick
        On Error Resume Next
        Dim ProfileName As String

        If e.RowIndex = -1 Then Exit Sub

        If e.RowIndex > -1 Then
            If e.ColumnIndex = mintLinkColumn Then
                ProfileName = Trim(flxHosts.CurrentRow.Cells(0).Value)
                DatabaseHelper.PreviewScanProfile(ProfileName)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows a hand cursor over cells of the link column and the default cursor elsewhere. The
    ''' cursor is reset on every move, so leaving the link column restores it. While mintLinkColumn
    ''' is -1, no cell matches.
    ''' </summary>
    Private Sub flxHosts_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles flxHosts.CellMouseMove

        On Error Resume Next

        Dim objThisGrid As System.Windows.Forms.DataGridView
        Dim objGraphics As System.Drawing.Graphics
        Dim RecNum As Short

        objGraphics = flxHosts.CreateGraphics()

        flxHosts.Cursor = Cursors.Default

        'Objects
        objThisGrid = flxHosts

        If e.RowIndex > -1 Then
            If e.ColumnIndex = mintLinkColumn Then
                flxHosts.Cursor = Cursors.Hand
                RecNum = e.RowIndex
            End If
        End If
        objGraphics.Dispose()
        objThisGrid = Nothing
    End Sub
End Class
End Namespace
