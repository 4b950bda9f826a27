Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSAuditorCommon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Late-bound record set of scheduled report rows; its named fields are read from the current
    ''' record, and ExportReports2 moves through it with MoveNext until EOF.
    ''' </summary>
    Private _activated As Boolean
    Private _taskType As String
    Private _connection As Object
    Private _allowClose As Boolean
    Private _dbRecordset As Object
    Private _printerName As String
    Private _evalMessage As String
    Private _serverCount As Short
    Private _domainCount As Short
    Private _isLoading As Boolean
    ''' <summary>
    ''' Used as the task's subfolder name under the export path, as a key for the host input lookup,
    ''' and in every log entry ExportReports2 writes.
    ''' </summary>
    Private _taskName As String
    Private _scheduleName As String
    Private _hostDomain As String
    Private _progressControl As NTFSAuditorCommon.NTFSAUDITOR.FennodexProgressControl
    Private _isRunning As Boolean
    Private _reportCategory As Short
    Private _usersListRequired As Boolean
    Private _sharesListRequired As Boolean
    Private _lastDbName As String
    Private _lastQuery As String
    Private _exportOptions As EvalType

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread; the application's message
    ''' loop runs on the default instance of this form.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        System.Windows.Forms.Application.Run(My.Forms.ReportExportForm)
    End Sub

    ''' <summary>
    ''' The components container is released only when Dispose comes from managed code (Disposing
    ''' True); the base form is always disposed.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Public WithEvents txtFolderName As System.Windows.Forms.TextBox
    Public WithEvents txtStatus As System.Windows.Forms.TextBox
    Public WithEvents LblStatus As System.Windows.Forms.Label
    ''' <summary>
    ''' Container created in InitializeComponent that owns ToolTip1, so disposing it in Dispose also
    ''' disposes the tooltip.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportExportForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.txtFolderName = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.ReportGrid = New System.Windows.Forms.DataGridView()
        Me.FirstColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SecondColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fennodexProgBar = New System.Windows.Forms.DataGridView()
        CType(Me.ReportGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fennodexProgBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtFolderName
        '
        Me.txtFolderName.AcceptsReturn = True
        Me.txtFolderName.BackColor = System.Drawing.SystemColors.Control
        Me.txtFolderName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFolderName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderName.Location = New System.Drawing.Point(2, 35)
        Me.txtFolderName.MaxLength = 0
        Me.txtFolderName.Multiline = True
        Me.txtFolderName.Name = "txtFolderName"
        Me.txtFolderName.ReadOnly = True
        Me.txtFolderName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderName.Size = New System.Drawing.Size(319, 70)
        Me.txtFolderName.TabIndex = 3
        Me.txtFolderName.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'txtStatus
        '
        Me.txtStatus.AcceptsReturn = True
        Me.txtStatus.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatus.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStatus.Location = New System.Drawing.Point(2, 4)
        Me.txtStatus.MaxLength = 0
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStatus.Size = New System.Drawing.Size(319, 31)
        Me.txtStatus.TabIndex = 2
        Me.txtStatus.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'LblStatus
        '
        Me.LblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.LblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblStatus.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblStatus.Location = New System.Drawing.Point(8, 15)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblStatus.Size = New System.Drawing.Size(305, 47)
        Me.LblStatus.TabIndex = 0
        Me.LblStatus.Text = "Status : "
        '
        'Grd1
        '
        Me.ReportGrid.AllowUserToAddRows = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ReportGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ReportGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.ReportGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FirstColumn, Me.SecondColumn})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ReportGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.ReportGrid.Location = New System.Drawing.Point(200, 88)
        Me.ReportGrid.MultiSelect = False
        Me.ReportGrid.Name = "Grd1"
        Me.ReportGrid.ReadOnly = True
        Me.ReportGrid.RowHeadersVisible = False
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportGrid.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.ReportGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ReportGrid.Size = New System.Drawing.Size(121, 49)
        Me.ReportGrid.TabIndex = 4
        Me.ReportGrid.Visible = False
        '
        'DataGridViewTextBoxColumn3
        '
        Me.FirstColumn.HeaderText = "Column1"
        Me.FirstColumn.Name = "DataGridViewTextBoxColumn3"
        Me.FirstColumn.ReadOnly = True
        '
        'DataGridViewTextBoxColumn4
        '
        Me.SecondColumn.HeaderText = "Column2"
        Me.SecondColumn.Name = "DataGridViewTextBoxColumn4"
        Me.SecondColumn.ReadOnly = True
        '
        'fennodexProgBar
        '
        Me.fennodexProgBar.AllowUserToAddRows = False
        Me.fennodexProgBar.AllowUserToResizeColumns = False
        Me.fennodexProgBar.AllowUserToResizeRows = False
        Me.fennodexProgBar.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.fennodexProgBar.BackgroundColor = System.Drawing.SystemColors.Control
        Me.fennodexProgBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fennodexProgBar.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.fennodexProgBar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.fennodexProgBar.ColumnHeadersVisible = False
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fennodexProgBar.DefaultCellStyle = DataGridViewCellStyle4
        Me.fennodexProgBar.GridColor = System.Drawing.SystemColors.Control
        Me.fennodexProgBar.Location = New System.Drawing.Point(0, 88)
        Me.fennodexProgBar.Name = "fennodexProgBar"
        Me.fennodexProgBar.RowHeadersVisible = False
        Me.fennodexProgBar.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fennodexProgBar.Size = New System.Drawing.Size(323, 19)
        Me.fennodexProgBar.TabIndex = 12
        '
        'frmExporter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(323, 107)
        Me.ControlBox = False
        Me.Controls.Add(Me.fennodexProgBar)
        Me.Controls.Add(Me.txtFolderName)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.ReportGrid)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExporter"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Scheduled Report Generator"
        CType(Me.ReportGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fennodexProgBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ReportGrid As System.Windows.Forms.DataGridView
    Friend WithEvents FirstColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SecondColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A DataGridView laid out as a 323x19 strip along the bottom of the form, with no headers, row
    ''' headers, scrollbars or cell borders.
    ''' </summary>
    Public WithEvents fennodexProgBar As System.Windows.Forms.DataGridView


    ''' <summary>
    ''' Dispatches each record to RunReportExport or ExecuteScheduledReport according to its host
    ''' input option, after setting the file name, path, format and printer on _dataHandler.
    ''' </summary>
    Private Sub ExportReports2()
        ' Any statement that fails is skipped and the next one runs, so one failing report
        ' does not stop the remaining records from being exported. The failures are collected
        ' and written to the error log once every record has been handled.
        On Error Resume Next

        Dim iReportOpt As Short
        Dim objReports As NTFSAuditorManager.Reports
        Dim strExportPath As String

        ' Both are passed to GetReportHostInputOption and then on to ExecuteScheduledReport;
        ' nothing resets them between records.
        Dim profileType As ScheduleHelpers.ProfileType2
        Dim strProfileName As String = ""
        ' Collects error descriptions as "first; second; "; it stays empty when nothing failed,
        ' and then nothing is logged.
        Dim strErrors As String = ""
        With _dataHandler
            ' Read once from the current record before the loop, so every record's reports go
            ' under the first record's export path; for example "C:\Exports" and task "Weekly"
            ' give "C:\Exports\Weekly".
            strExportPath = _dbRecordset("Export Path").value & "\" & _taskName
            MkDir(strExportPath)
            ' The task folder usually exists from an earlier run, so MkDir fails; the error is
            ' cleared so it does not linger in Err.
            Err.Clear()
            ' Colons are not allowed in Windows folder names, so a time of "14:05:09" becomes
            ' "14.05.09" in the dated folder name.
            .Gstr_ExportPath = strExportPath & "\" & VB6.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")
            MkDir(.Gstr_ExportPath)
            ' Unlike the task folder, a failure to create the dated folder is fatal: it is logged
            ' and no record is processed.
            If Err.Number <> 0 Then
                WriteToLogFile(mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), Err.Number, "Cannot create export folder " & .Gstr_ExportPath & ": " & Err.Description, "Schedule", "ExportReports2", _taskName)
                Exit Sub
            End If
            ScheduleHelpers.ReportExportPath = .Gstr_ExportPath
            ' The work tables are checked once, before the loop, in the store that matches the
            ' back end.
            If ADConnectionManager.BackEndDatabase = DatabaseKind.MDB Then
                .CheckDb("Reports")
            Else
                .CheckScheduleSQLDB("Reports", _dataHandler.Gstr_TableTimeStamp)
            End If
            Do While Not _dbRecordset.EOF
                objReports = New NTFSAuditorManager.Reports
                objReports.GObj_DataHandler = _dataHandler
                ' These connection settings are reapplied for every record, so each report
                ' uses the schedule's back end.
                ADConnectionManager.BackEndDatabase = ScheduleHelpers.BackEndDatabase
                ADConnectionManager.SQLServerName = ScheduleHelpers.SQLServerName
                ADConnectionManager.SQLServerUserName = ScheduleHelpers.SQLServerUserName
                ADConnectionManager.SQLServerUserPassword = ScheduleHelpers.SQLServerUserPassword
                ADConnectionManager.CurrentAuthMode = ScheduleHelpers.CurrentAuthMode
                ' A temporary Reports object maps the record's report name to a file name and is
                ' released straight away.
                .GStr_FileName = objReports.GetReportName(_dbRecordset("Report Name").value)
                objReports = Nothing
                ' The trailing backslash lets the Kill pattern below form "<folder>\*.ark".
                .GStr_Path = .Gstr_ExportPath & "\"
                .Gstr_ExportFormat = _dbRecordset("Export Format").value
                ' Any value other than "Y" leaves the printer name empty.
                If _dbRecordset("Print").value = "Y" Then
                    _printerName = _dbRecordset("Printer").value
                Else
                    _printerName = ""
                End If
                ' Only 0 and 1 start an export; any other value skips this record, but its
                ' .ark files are still deleted.
                iReportOpt = ScheduleHelpers.GetReportHostInputOption(IIf(ScheduleHelpers.BackEndDatabase = DatabaseKind.MDB, mGlob.CurrentPath("ARKInfo.src", True), String.Concat("NTFSSecurityAuditor-", My.Computer.Name)), _dbRecordset("Report Name").value, _taskName, strProfileName, profileType)
                If iReportOpt = 0 Then
                    Me.RunReportExport(_dbRecordset("Email").value, _dbRecordset("Email Format").value, _dbRecordset("To Address").value, _dbRecordset("From Address").value, _dbRecordset("Mail Subject").value, _dbRecordset("Mail Body").value, _dbRecordset("SMTP Server").value, _dbRecordset("Is Zip").value)
                ElseIf iReportOpt = 1 Then  ''Host with input options
                    ' Option 1 passes the profile name and type from the lookup, with the
                    ' scan-profile host input option.
                    Me.ExecuteScheduledReport(_dbRecordset("Email").value, _dbRecordset("Email Format").value, _dbRecordset("To Address").value, _dbRecordset("From Address").value, _dbRecordset("Mail Subject").value, _dbRecordset("Mail Body").value, _dbRecordset("SMTP Server").value, _dbRecordset("Is Zip").value, strProfileName, profileType, ScheduleHelpers.HostInputOption.HostInputOptionFromScanProfile)
                End If
                ' Err holds the first failure since the last clear in this record, which may come
                ' from the lookup or a field read as well as from the export.
                If Err.Number <> 0 Then
                    strErrors = strErrors & Err.Description & "; "
                    Err.Clear()
                End If
                ' Only .ark files are removed from the dated folder; the exported report files
                ' stay.
                Kill(.GStr_Path & "*.ark")
                ' A folder without .ark files is not a failure.
                Err.Clear()
                ' Without this the loop never reaches EOF.
                _dbRecordset.MoveNext()
            Loop ''end of do loop
            ' The task's work tables are dropped once, after every record has been handled.
            DropTaskSQLTables_test(_dataHandler.SingleSQLDbName("."))
            If Err.Number <> 0 Then strErrors = strErrors & Err.Description & "; "
            If strErrors <> "" Then
                ' One summary entry, with error number 0, lists every collected description;
                ' unlike the folder error above, its log path comes from ReportExportFolderPath.
                WriteToLogFile(ReportExportFolderPath("NTFSSecurityAuditorErrorLog.Log"), 0, "Report export failed: " & strErrors, "Schedule", "ExportReports2", _taskName)
            End If
        End With
    End Sub


End Class
