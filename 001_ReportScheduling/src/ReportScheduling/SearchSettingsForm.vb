' Fills a grid (flxHosts) and a summary text box that describe the settings of a report search.
' Each grid loader first calls FormatGridColumns to set the column count and the tab-separated
' headers, then appends one row per item. The items come either from DatabaseHelper or from ADODB
' recordsets opened with SQL built from the task name and report ID. The scan-profile loader
' stores the last column index in intMaxLastColumn, and the cell-click handler compares clicks
' against it to open a profile preview. The two summary methods clear SummaryTextBox and append
' bold headings and normal "-->" lines, one from stored settings and one from in-memory selection
' objects.
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Namespace ReportScheduling
Partial Friend Class SearchSettingsForm
    Inherits System.Windows.Forms.Form


    'Const
    Private Const msthisForm As String = "NTFSAUDITOR-Main-frmSearchSettings" '## Error Handling

    ''' <summary>
    ''' Passed as the default column count to FormatGridColumns, giving two-column grids such as the
    ''' default "Domain Name"/"Server Name" layout.
    ''' </summary>
    Private Const COL_FILE_PATH_MAX_ROW_COUNT As Int16 = 2
    Private Const FILE_PATH_LEN_MAX_LEN As Int16 = 250

    'Default grid column headers
    Private Const PROPERTY_PROPERTIES As String = "Domain Name" & vbTab & "Server Name"

    'Common - Name & Path
    Public gstrReportTitle As String 'This Search Name
    Public gstrReportID As String 'Search Name ID
    Public gstrTaskName As String

    Public gTaskType As NTFSAuditorCommon.mGlob.TaskTypeEnum
    Public gblnIsForSchdule As Boolean
    Public gCurrentAction As NTFSAuditorCommon.SearchInfo.PowerExportActionEnum

    'Flag to Check From which form shall Letting this form to open
    Dim mblnOpenFlag1 As Boolean
    Dim mblnOpenFlag2 As Boolean

    Dim m_ObjectType As NTFSAuditorCommon.mVariables.ObjectTypeEnum

    Dim mintTotalPages As Integer 'Mantain the no.of pages to fit in to the report viewer buttons.which enables/Disables

    Const CENTER_SCREEN_HEIGHT As Int16 = 1750
    ''' <summary>
    ''' Set by LoadAppliedScanProfileForReport to the index of the grid's last column (1 for a
    ''' two-column grid); flxHosts_CellContentClick opens a preview only for clicks in this column,
    ''' so it must be set before clicks are meaningful.
    ''' </summary>
    Dim intMaxLastColumn As Short 'Column ID for preview link

    ''' <summary>
    ''' Gives one cell a hyperlink look (blue, underlined default font). The only caller passes
    ''' RowCount - 1 and ColumnCount - 1, so both comparisons are equalities and the style is
    ''' applied to the bottom-right cell, e.g. row 0, column 1 after the first row is added.
    ''' </summary>
    Private Sub SetPreviewLinkStyle(ByVal nRow As Short, ByVal nCol As Short)
        If flxHosts.RowCount - 1 <= nRow AndAlso flxHosts.ColumnCount - 1 <= nCol Then
            flxHosts.Rows(nRow).Cells(nCol).Style.ForeColor = Color.Blue
            flxHosts.Rows(nRow).Cells(nCol).Style.Font = New Font(Control.DefaultFont, FontStyle.Underline)
        End If
    End Sub

    ''' <summary>
    ''' Asks DatabaseHelper how many host input rows the report has, receiving the display text and
    ''' scan profile type through strDisplay and vProfileDetail. A count of 0 shows the empty
    ''' default two-column header, a count of 1 shows the applied scan profile, and any other count
    ''' leaves the grid untouched.
    ''' </summary>
    Private Sub LoadReportHostInputOption(ByRef Name As String, ByRef ReportID As String, ByRef bIsCommon As Boolean, ByRef strTaskName As String, ByRef blnIsForSchdule As Boolean)
        Dim nRowCount As Short
        Dim vProfileDetail As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum
        Dim strDisplay As String = ""

        ' For a common report no report ID is passed (Nothing), so the lookup is by task name
        ' alone; otherwise the report ID narrows it.
        If bIsCommon = True Then
            nRowCount = DatabaseHelper.GetReportHostInputOption(strTaskName, Nothing, bIsCommon, strDisplay, vProfileDetail)

        Else
            nRowCount = DatabaseHelper.GetReportHostInputOption(strTaskName, ReportID, bIsCommon, strDisplay, vProfileDetail)

        End If

        If nRowCount = 0 Then
            FormatGridColumns(True, PROPERTY_PROPERTIES, COL_FILE_PATH_MAX_ROW_COUNT)
        ElseIf nRowCount = 1 Then
            LoadAppliedScanProfileForReport(strTaskName, strDisplay, vProfileDetail)

        End If
    End Sub

    ''' <summary>
    ''' Lays out "Applied Scan Profile"/"Servers/Domains" headers and appends a single row whose
    ''' second cell is the preview link text. It records the last column index for the click
    ''' handler. Any runtime error jumps to ErrHandle and is written to the log with this form's
    ''' label and the method name.
    ''' </summary>
    Private Sub LoadAppliedScanProfileForReport(ByRef strTaskName As String, ByRef strDisplay As String, ByRef vScanProfile As NTFSAuditorCommon.mVariables.ScanProfileTypeEnum)
        On Error GoTo ErrHandle

        FormatGridColumns(True, "Applied Scan Profile" & vbTab & "Servers/Domains", COL_FILE_PATH_MAX_ROW_COUNT)

        'Display Server name and print it
        With flxHosts
            ' Rows are appended rather than replaced, so rows already in the grid stay above this
            ' one.
            .RowCount = .RowCount + 1
            .Rows(.RowCount - 1).Cells(0).Value = strDisplay
            .Rows(.RowCount - 1).Cells(1).Value = "Click here to preview"
            SetPreviewLinkStyle(.RowCount - 1, .ColumnCount - 1)

        End With
        ' Must be set after FormatGridColumns has fixed the column count; with two columns this
        ' stores 1, matching the cell that holds "Click here to preview".
        intMaxLastColumn = flxHosts.ColumnCount - 1

        Exit Sub
ErrHandle:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, msthisForm, "LoadAppliedScanProfileForReport")
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Restores the default cursor each time the form is activated.
    ''' </summary>
    Private Sub SearchSettingsForm_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Activated
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub SearchSettingsForm_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Load
    End Sub

    ''' <summary>
    ''' Sets the grid's column count, then, when headers are requested, turns on cell wrapping and
    ''' splits strDataSource on tab characters to name the columns in order. For example, "Folder
    ''' Path" &amp; vbTab &amp; "Include sub-folders" &amp; vbTab &amp; "Folder level" with
    ''' nColCount 3 names columns 0, 1 and 2. Existing rows are not cleared here.
    ''' </summary>
    Private Sub FormatGridColumns(ByRef bIsColumnHeader As Boolean, Optional ByRef strDataSource As String = PROPERTY_PROPERTIES, Optional ByRef nColCount As Short = COL_FILE_PATH_MAX_ROW_COUNT)
        Dim i As Short
        Dim strTempArray() As String = Nothing

        With flxHosts
            .ColumnCount = nColCount
            If bIsColumnHeader = True Then
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                strTempArray = strDataSource.Split(CChar(vbTab))
                For i = 0 To strTempArray.GetLength(0) - 1
                    .Columns(i).HeaderText = strTempArray(i)
                Next

                strTempArray = Nothing

            End If
        End With

    End Sub

    ''' <summary>
    ''' Shows a one-column "Account Name" grid filled from tblAccountsList for the given report. The
    ''' window is locked before the query and unlocked with LockWindowUpdate(0) at the end. The
    ''' unlock runs even when the connection or recordset fails to open, because those failures are
    ''' only return values that skip the block.
    ''' </summary>
    Private Sub LoadAccountsList(ByRef strDBName As String, ByRef strSearchPath As String, ByRef strReportID As String)
        Dim strSQLQuery As String
        Dim oConnection As Object = Nothing
        Dim oRecordSet As Object = Nothing

        FormatGridColumns(True, "Account Name", 1)

        'Lock the Screen
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

        ' A blank or whitespace-only task name drops the TaskName filter, so every account row
        ' stored for the report ID is listed.
        If Len(Trim(strSearchPath)) <> 0 Then
            strSQLQuery = "Select [Account Name] from [tblAccountsList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strSearchPath) & " And [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        Else
            strSQLQuery = "Select [Account Name] from [tblAccountsList] where [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        End If


        ' The connection and recordset are late-bound COM objects typed As Object, so field access
        ' such as oRecordSet("Account Name") is resolved at run time.
        oConnection = CreateObject("ADODB.Connection")

        If NTFSAuditorCommon.mGlob.OpenConnection(oConnection, strDBName) Then
            'Open the accounts in Recordset Object
            oRecordSet = CreateObject("ADODB.Recordset")

            If NTFSAuditorCommon.mGlob.OpenRecordSet(oRecordSet, strSQLQuery, oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic) Then
                ' Appends one grid row per record until EOF; an empty result leaves only the
                ' header. The recordset is closed before the connection.
                Do While Not oRecordSet.EOF

                    With flxHosts
                        .RowCount = .RowCount + 1
                        .Rows(.RowCount - 1).Cells(0).Value = oRecordSet("Account Name").Value
                    End With

                    oRecordSet.MoveNext()
                Loop

                NTFSAuditorCommon.mGlob.CloseRecordset(oRecordSet, True)
            End If

            NTFSAuditorCommon.mGlob.CloseConnection(oConnection)

        End If

        'UnLock the Screen
        DatabaseHelper.LockWindowUpdate(0)

    End Sub

    ''' <summary>
    ''' Shows a three-column grid of folder path, include-subfolders flag and folder level from
    ''' tblSharedFoldersList, using the same lock, query, fill and unlock sequence as
    ''' LoadAccountsList.
    ''' </summary>
    Private Sub LoadSharedFoldersList(ByRef DBName As String, ByRef strSearchName As String, ByRef strReportID As String)
        Dim strSQLQuery As String
        Dim oConnection As Object = Nothing
        Dim oRecordSet As Object = Nothing

        FormatGridColumns(True, "Folder Path" & vbTab & "Include sub-folders" & vbTab & "Folder level", 3)

        'Lock the Screen
        DatabaseHelper.LockWindowUpdate(Me.Handle.ToInt32)

        ' As with accounts, an empty or blank search name filters by report ID only.
        If Len(Trim(strSearchName)) <> 0 Then
            strSQLQuery = "Select [Folder Path],[Folder Level], [Include subFolders] from [tblSharedFoldersList] where [TaskName] = " & NTFSAuditorCommon.mGlob.Quotes(strSearchName) & " And [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        Else
            strSQLQuery = "Select [Folder Path],[Folder Level], [Include subFolders] from [tblSharedFoldersList] where [ReportID] = " & NTFSAuditorCommon.mGlob.Quotes(strReportID)
        End If

        oConnection = CreateObject("ADODB.Connection")

        If NTFSAuditorCommon.mGlob.OpenConnection(oConnection, DBName) Then
            'Open the folders in Recordset Object
            oRecordSet = CreateObject("ADODB.Recordset")

            If NTFSAuditorCommon.mGlob.OpenRecordSet(oRecordSet, strSQLQuery, oConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockPessimistic) Then
                Do While Not oRecordSet.EOF

                    With flxHosts
                        .RowCount = .RowCount + 1
                        .Rows(.RowCount - 1).Cells(0).Value = oRecordSet("Folder Path").Value
                        .Rows(.RowCount - 1).Cells(1).Value = oRecordSet("Include subfolders").Value
                        ' The level cell depends on the flag: with subfolders included, level 0
                        ' shows "All" and a non-zero level, e.g. 2, shows 2; without subfolders it
                        ' shows "Not Applicable" whatever level is stored.
                        If oRecordSet("Include Subfolders").Value = True Then
                            If oRecordSet("Folder Level").Value <> 0 Then
                                .Rows(.RowCount - 1).Cells(2).Value = oRecordSet("Folder Level").Value
                            Else
                                .Rows(.RowCount - 1).Cells(2).Value = "All"
                            End If
                        Else
                            .Rows(.RowCount - 1).Cells(2).Value = "Not Applicable"
                        End If
                    End With

                    oRecordSet.MoveNext()
                Loop

                NTFSAuditorCommon.mGlob.CloseRecordset(oRecordSet, True)
            End If

            NTFSAuditorCommon.mGlob.CloseConnection(oConnection)

        End If

        'UnLock the Screen
        DatabaseHelper.LockWindowUpdate(0)

    End Sub

    ''' <summary>
    ''' Opens a scan profile preview when the link column is clicked. Header clicks (row -1) are
    ''' ignored. The profile name is taken, trimmed, from the first cell of the grid's current row.
    ''' On Error Resume Next means a failing preview call does not interrupt the UI.
    ''' </summary>
    Private Sub flxHosts_CellContentClick(ByVal eventSender As Object, ByVal eventArgs As DataGridViewCellEventArgs) Handles flxHosts.CellContentClick
        On Error Resume Next

        'Condition to check the current Cell is Valid cel or not
        If eventArgs.RowIndex = -1 Then Exit Sub

        If eventArgs.RowIndex > -1 Then

            'Check Whether the Cell index is the preview column
            If eventArgs.ColumnIndex = intMaxLastColumn Then
                Dim strProfileName As String

                'PREVIEW
                strProfileName = Trim(flxHosts.CurrentRow.Cells(0).Value)
                DatabaseHelper.PreviewScanProfile(strProfileName)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Replaces the headers with "Properties"/"Value" and appends one row per dictionary entry, key
    ''' in column 0 and value in column 1, in the dictionary's enumeration order. Any exception is
    ''' caught and discarded, leaving the rows added up to that point.
    ''' </summary>
    Public Sub SetDataSource(ByVal Items As System.Collections.Generic.Dictionary(Of String, String))

        Dim Key As String
        Dim strValue As String
        Try

            Call FormatGridColumns(True, "Properties" & vbTab & "Value", 2)
            For Each Key In Items.Keys
                ' strValue is reset before each lookup so that a failed TryGetValue cannot carry
                ' the previous entry's value into the row.
                strValue = String.Empty
                Items.TryGetValue(Key, strValue)
                With flxHosts
                    .RowCount = .RowCount + 1
                    .Rows(.RowCount - 1).Cells(0).Value = Key
                    .Rows(.RowCount - 1).Cells(1).Value = strValue
                End With
            Next Key
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the summary for a stored search by querying DatabaseHelper for each section in turn:
    ''' name, report type, selected shares/folders/files, access control types, basic and advanced
    ''' permissions, then security principals. Exceptions are logged using Err.Number and
    ''' Err.Description under this form's label.
    ''' </summary>
    Public Sub LoadSearchSummary(ByVal strReportName As String)
        Dim alAdvancedList As New List(Of String)
        Dim bIsCommon As Boolean
        Dim objSharedfilerList As New List(Of String)
        Dim lngAceID As Int32
        Dim strSearchPath As String = String.Empty
        'For Permission Summary View
        Dim strDomainName As String = String.Empty
        Dim strReportType As String = String.Empty
        Dim lstBasic As New List(Of String)
        Dim lstAdvanced As New List(Of String)
        Dim lstCommonPermissions As New List(Of String)
        Dim strTableName As String = String.Empty
        'Account info
        Dim lstSelectedAccounts As New List(Of String)

        Try
            SummaryTextBox.Clear()

            DatabaseHelper.MakeBold("Search Name:" & Space(1) & strReportName & vbCrLf, SummaryTextBox)
            DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            ' strReportType and bIsCommon are read from this call's arguments afterwards. They
            ' start as an empty string and False, and those initial values decide the branches
            ' below if they are not filled in.
            DatabaseHelper.GetReportDetails(strReportName, bIsCommon, lngAceID, strSearchPath, Nothing, True, True, True, strReportType, strDomainName)

            ' Only the exact value "DACL" is labelled as permissions; every other value, including
            ' an empty string, is labelled "Auditing (SACL)".
            If strReportType = "DACL" Then
                DatabaseHelper.MakeBold("Report Type:" & Space(1) & "Permissions (DACL)" & vbCrLf, SummaryTextBox)
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            Else
                DatabaseHelper.MakeBold("Report Type:" & Space(1) & "Auditing (SACL)" & vbCrLf, SummaryTextBox)
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            End If

            'To Get Shares,Files, Folder List selected for this search name
            DatabaseHelper.GetSavedSearchShareFolderList(strReportName, objSharedfilerList)
            DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            DatabaseHelper.MakeBold("Selected shares/folders/files:" & vbCrLf, SummaryTextBox)
            For Each lstElement In objSharedfilerList
                DatabaseHelper.MakeNormal("-->" & Space(1) & lstElement & vbCrLf, SummaryTextBox)
            Next lstElement

            DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            DatabaseHelper.MakeBold("Access Control Type:" & vbCrLf, SummaryTextBox)

            ' The ACE table is chosen only for "DACL" or "SACL". For any other type strTableName
            ' stays empty when passed to GetSelectedAceList.
            If strReportType = "DACL" Then
                strTableName = "tblSelectedAceTypes"
            ElseIf strReportType = "SACL" Then
                strTableName = "tblSelectedAuditTypes"
            End If

            Call DatabaseHelper.GetSelectedAceList(strTableName, strReportName, alAdvancedList)

            ''Return the selected ACE types
            For Each lstElement In alAdvancedList
                DatabaseHelper.MakeNormal("-->" & Space(1) & lstElement & vbCrLf, SummaryTextBox)
            Next lstElement

            'Get Selected Basic Permissions List
            DatabaseHelper.GetSelectedBasicPermissions(strReportName, lstBasic)

            ' The basic section, heading included, is written only when at least one basic
            ' permission was returned.
            If lstBasic.Count > 0 Then
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
                DatabaseHelper.MakeBold("Basic Permissions:" & vbCrLf, SummaryTextBox)

                For Each lstElement In lstBasic
                    DatabaseHelper.MakeNormal("-->" & Space(1) & lstElement & vbCrLf, SummaryTextBox)
                Next lstElement
            End If

            'Get Selected Advanced Permissions List
            DatabaseHelper.GetSelectedAdvancedPermissions(strReportName, lstAdvanced)
            'Get Advanced Dacl/Sacl Permission Types
            DatabaseHelper.GetSelectedCommonPermissions(strReportName, lstCommonPermissions)

            ' The common permission options are printed only inside this block, so they are
            ' omitted whenever the advanced list is empty. The heading reads "Advanced
            ' Permissions:" for DACL and "Permissions:" otherwise.
            If lstAdvanced.Count > 0 Then
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
                If strReportType = "DACL" Then
                    DatabaseHelper.MakeBold("Advanced Permissions:" & vbCrLf, SummaryTextBox)
                Else
                    DatabaseHelper.MakeBold("Permissions:" & vbCrLf, SummaryTextBox)
                End If
                For Each lstElement In lstAdvanced
                    DatabaseHelper.MakeNormal("-->" & Space(1) & lstElement & vbCrLf, SummaryTextBox)
                Next lstElement
                'Print the other options which are there for Permission and Auditing
                For Each lstElement In lstCommonPermissions
                    DatabaseHelper.MakeNormal("-->" & Space(1) & lstElement & vbCrLf, SummaryTextBox)
                Next lstElement
            End If

            DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            DatabaseHelper.MakeBold("Selected Security Principals:" & vbCrLf, SummaryTextBox)

            ' A non-common search lists its stored accounts one per line; a common search shows a
            ' single line covering all principals on the ACE list instead.
            If bIsCommon = False Then
                'get the selected account information for this search criteria
                lstSelectedAccounts = DatabaseHelper.GetSelectedAccountsForSearch(strReportName)
                For Each lstElement In lstSelectedAccounts
                    DatabaseHelper.MakeNormal(Space(1) & lstElement & vbCrLf, SummaryTextBox)
                Next lstElement
            Else
                DatabaseHelper.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, SummaryTextBox)
            End If

        Catch ex As Exception

            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, msthisForm, "LoadSearchSummary")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the summary from in-memory selections instead of the database. Principals are written
    ''' before shares here, and IsAuditReport selects the source: the report selection object for
    ''' permission reports, AsaclInfo for audit reports. A Nothing AsaclInfo is tolerated in every
    ''' audit branch.
    ''' </summary>
    Public Sub LoadNewSearchSummary(mobjReportSeleInfo As NTFSAUDITOR.BuiltinReportSelectionInfo, AsaclInfo As NTFSAuditorCommon.AuditInfoSelection)

        'Account info
        Dim strSelectedAccounts As String
        Dim strSelectedShares As String
        Dim wrapper As NTFSAuditorCommon.ShareFolderWrapper
        Dim strSelectedAceTypes As String
        Dim strSelectedBasic As String
        Dim strSelectedAdvanced As String

        Try

            SummaryTextBox.Clear()

            DatabaseHelper.MakeBold("Report Name:" & Space(1) & mobjReportSeleInfo.SearchReportName & vbCrLf, SummaryTextBox)
            DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)

            If mobjReportSeleInfo.IsAuditReport = False Then
                DatabaseHelper.MakeBold("Report Type:" & Space(1) & "Permissions (DACL)" & vbCrLf, SummaryTextBox)
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            Else
                DatabaseHelper.MakeBold("Report Type:" & Space(1) & "Auditing (SACL)" & vbCrLf, SummaryTextBox)
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            End If

            ' With no selected accounts, or for an audit report with no AsaclInfo or an empty user
            ' list, the blanket "All security principals" line is written instead of names.
            DatabaseHelper.MakeBold("Selected Security Principals:" & vbCrLf, SummaryTextBox)
            If mobjReportSeleInfo.IsAuditReport = False Then
                If mobjReportSeleInfo.SelectedAccounts.Count > 0 Then
                    For Each strSelectedAccounts In mobjReportSeleInfo.SelectedAccounts
                        DatabaseHelper.MakeNormal(Space(1) & strSelectedAccounts & vbCrLf, SummaryTextBox)
                    Next
                Else
                    DatabaseHelper.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, SummaryTextBox)
                End If
            Else
                ' For audit reports the user list comes from AsaclInfo; when AsaclInfo is Nothing
                ' the same fallback line as an empty list is used.
                If AsaclInfo IsNot Nothing Then
                    If AsaclInfo.UserList.Count > 0 Then

                        For Each strAccountName As String In AsaclInfo.UserList
                            DatabaseHelper.MakeNormal(Space(1) & strAccountName & vbCrLf, SummaryTextBox)
                        Next
                    Else
                        DatabaseHelper.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, SummaryTextBox)
                    End If
                Else
                    DatabaseHelper.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbCrLf, SummaryTextBox)
                End If
            End If

            DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            DatabaseHelper.MakeBold("Selected shares/folders/files:" & vbCrLf, SummaryTextBox)
            If mobjReportSeleInfo.IsAuditReport = False Then
                For Each strSelectedShares In mobjReportSeleInfo.SharedFolderList
                    If Not String.IsNullOrEmpty(strSelectedShares) Then
                        DatabaseHelper.MakeNormal("-->" & Space(1) & strSelectedShares & vbCrLf, SummaryTextBox)
                    End If

                Next
            Else

                ' For an audit report without AsaclInfo, or with no share wrappers, the shares
                ' heading is followed by no entries. Wrappers with an empty ShareName are skipped.
                If AsaclInfo IsNot Nothing Then
                    If AsaclInfo.ShareWrapper.Count > 0 Then
                        For Each wrapper In AsaclInfo.ShareWrapper
                            If Not String.IsNullOrEmpty(wrapper.ShareName) Then
                                DatabaseHelper.MakeNormal("-->" & Space(1) & wrapper.ShareName & vbCrLf, SummaryTextBox)
                            End If
                        Next
                    End If
                End If
            End If

            DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
            DatabaseHelper.MakeBold("Access Control Type:" & vbCrLf, SummaryTextBox)
            If mobjReportSeleInfo.IsAuditReport = False Then
                'Get the access control type for this search
                For Each strSelectedAceTypes In mobjReportSeleInfo.SelectedAceTypes
                    If Not String.IsNullOrEmpty(strSelectedAceTypes) Then
                        DatabaseHelper.MakeNormal("-->" & Space(1) & strSelectedAceTypes & vbCrLf, SummaryTextBox)
                    End If

                Next
            Else
                ' The three audit flags are checked independently, so a selection with both
                ' IsSuccess and IsAll set prints both a "Success" and a "Both" line.
                If AsaclInfo IsNot Nothing Then
                    If AsaclInfo.IsSuccess = True Then
                        DatabaseHelper.MakeNormal("-->" & Space(1) & "Success" & vbCrLf, SummaryTextBox)
                    End If

                    If AsaclInfo.IsFailure = True Then
                        DatabaseHelper.MakeNormal("-->" & Space(1) & "Failure" & vbCrLf, SummaryTextBox)
                    End If
                    If AsaclInfo.IsAll = True Then
                        DatabaseHelper.MakeNormal("-->" & Space(1) & "Both" & vbCrLf, SummaryTextBox)
                    End If
                End If
            End If

            ' Basic permissions belong only to permission reports. An empty list prints "Basic
            ' Permissions: All Permissions" without a preceding blank line.
            If mobjReportSeleInfo.IsAuditReport = False Then
                If mobjReportSeleInfo.BasicPermissions.Count > 0 Then
                    DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
                    DatabaseHelper.MakeBold("Basic Permissions:" & vbCrLf, SummaryTextBox)
                    'Get Selected Basic Permissions
                    For Each strSelectedBasic In mobjReportSeleInfo.BasicPermissions
                        If Not String.IsNullOrEmpty(strSelectedBasic) Then
                            DatabaseHelper.MakeNormal("-->" & Space(1) & strSelectedBasic & vbCrLf, SummaryTextBox)
                        End If

                    Next
                Else
                    DatabaseHelper.MakeBold("Basic Permissions: All Permissions" & vbCrLf, SummaryTextBox)
                End If
            End If

            'Selected Advanced Permissions
            If mobjReportSeleInfo.AdvancedPermissions.Count > 0 Then
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
                DatabaseHelper.MakeBold("Advanced Permissions:" & vbCrLf, SummaryTextBox)

                For Each strSelectedAdvanced In mobjReportSeleInfo.AdvancedPermissions
                    If Not String.IsNullOrEmpty(strSelectedAdvanced) Then
                        DatabaseHelper.MakeNormal("-->" & Space(1) & strSelectedAdvanced & vbCrLf, SummaryTextBox)
                    End If
                Next
            Else
                ' Advanced permissions apply to both report types; when none are selected a single
                ' "Permissions: All Permissions" line is written.
                DatabaseHelper.MakeBold("Permissions: All Permissions" & vbCrLf, SummaryTextBox)
            End If

            ' Both branches add a blank line first and then state the IncludeFiles value as "True"
            ' or "False".
            If mobjReportSeleInfo.IncludeFiles = True Then
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
                DatabaseHelper.MakeBold("Include Files: True" & vbCrLf, SummaryTextBox)
            Else
                DatabaseHelper.MakeBold(vbCrLf, SummaryTextBox)
                DatabaseHelper.MakeBold("Include Files: False" & vbCrLf, SummaryTextBox)
            End If

        Catch ex As Exception

            ' Failures are logged through Err.Number and Err.Description with the label
            ' "LoadSearchSummary", so log entries from both summary methods share that label.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, msthisForm, "LoadSearchSummary")
        End Try

    End Sub


End Class
End Namespace
