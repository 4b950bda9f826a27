' Exports every report row of the current scheduled task into a new timestamped folder beneath the
' task's export path. ExportReports walks _dbRecordset one row at a time. For each row it splits
' the report name into a resource and a tab, then sets shared _dataHandler fields that the export
' helpers read afterwards. GetReportHostInputOption then picks the route: ExportSchedule or
' PrepareStandardReportData. After the loop it drops the task's SQL tables and deletes leftover
' .ark files.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

#Region " Local Variables "
#End Region
    Private Sub ExportReports()
        ' Runtime errors are skipped, so a failing row or helper does not stop the remaining rows
        ' from being exported.
        On Error Resume Next

        Dim rc As Short
        Dim gintldapPort As Object
        Dim rsReportOptionsData As Object
        Dim gstrReportName As String
        Dim strExportPath As String
        Dim strResource As String
        Dim profileName As String
        Dim profileType As ScheduleHelpers.ProfileType2

        strResource = String.Empty
        profileName = ""
        gintldapPort = Nothing
        rsReportOptionsData = Nothing

        With _dataHandler
            ' The export path is read from the current, normally first, row, so every report of
            ' the task lands under the same task folder.
            strExportPath = _dbRecordset("Export Path").value & "\" & _taskName

            'If the export path is not found
            'then the directory will be created.

            If Len(Dir(strExportPath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Directory)) = 0 Then
                If Not CreateFolder(strExportPath) Then
                    Exit Sub
                End If
            End If

            ' Discards any error left in Err by the Dir or CreateFolder calls above.
            Err.Clear()

            'Global output path
            .Gstr_ExportPath = strExportPath & "\" & VB6.Format(Today, "yyyy-mm-dd") & " " & Replace(CStr(TimeOfDay), ":", ".")
            ' A run at 14:05:09 gives a folder ending in "14.05.09", because colons are replaced
            ' and cannot appear in folder names.
            ReportExportPath = .Gstr_ExportPath

            If Len(Dir(.Gstr_ExportPath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Directory)) = 0 Then
                If Not CreateFolder(.Gstr_ExportPath) Then
                    Exit Sub
                End If
            End If

            While Not _dbRecordset.EOF
                gstrReportName = _dbRecordset("Report Name").Value
                ' For "Users and Groups-Members", InStr returns 17, so the resource is "Users and
                ' Groups". Without a hyphen, Math.Max clamps the length to 0 and the resource is
                ' empty.
                strResource = Mid(gstrReportName, 1, Math.Max(InStr(gstrReportName, "-") - 1, 0))

                Dim gstrResourceName As String

                ' Without a hyphen InStr returns 0, so Mid starts at 1 and the whole report name
                ' becomes the tab part.
                gstrResourceName = Mid(gstrReportName, InStr(gstrReportName, "-") + 1)


                ' this if condition is a recent modification to ensure that the frame work
                ' adapts to the user's database modificaiton. for example, if the user decided to 
                ' work in a the access database mode but when creting a task if he chooses to work with
                'sql server this condition is important
                If BackEndDatabase = DatabaseKind.SQL Then 'SQLSERVER Database
                    ' Each row gets a fresh table timestamp built from yyyymmdd and HHmmss, and
                    ' Domains tables carry an extra prefix. This happens only on a SQL backend.
                    If strResource = "Domains" Then
                        _dataHandler.Gstr_TableTimeStamp = "STDDOMREP" & VB6.Format(Today, "yyyymmdd").Trim() & Format(TimeOfDay, "HHmmss")
                    Else
                        _dataHandler.Gstr_TableTimeStamp = VB6.Format(Today, "yyyymmdd").Trim() & Format(TimeOfDay, "HHmmss")
                    End If
                End If
                ' The two combined resource names are mapped to their short internal names. Here
                ' FileName keeps the raw report name and Tab gets the display name. The last
                ' branch swaps these two.
                If strResource = "Users and Groups" Then
                    _dataHandler.GStr_Resource = "Users"
                    strResource = "Users"
                    gstrReportName = "Users-" & gstrResourceName
                    gstrReportName = GetDisplayTabNameFromInternalTabName(gstrReportName)

                    .GStr_FileName = _dbRecordset("Report Name").Value
                    .GStr_Tab = gstrReportName
                ElseIf strResource = "Shares and Resources" Then
                    _dataHandler.GStr_Resource = "Resources"
                    strResource = "Resources"
                    gstrReportName = "Resources-" & gstrResourceName
                    gstrReportName = GetDisplayTabNameFromInternalTabName(gstrReportName)
                    .GStr_FileName = _dbRecordset("Report Name").Value
                    .GStr_Tab = gstrReportName
                Else
                    _dataHandler.GStr_Resource = strResource
                    gstrReportName = GetDisplayTabNameFromInternalTabName(gstrReportName)
                    .GStr_FileName = gstrReportName
                    .GStr_Tab = _dbRecordset("Report Name").Value
                End If
                .GStr_Path = .Gstr_ExportPath & "\"
                .Gstr_ExportFormat = _dbRecordset("Export Format").value
                ' The printer is used only when the row's Print flag is exactly "Y"; otherwise it
                ' is cleared so a previous row's printer is not reused.
                If _dbRecordset("Print") = "Y" Then
                    _printerName = _dbRecordset("Printer").value
                Else
                    _printerName = ""
                End If
                ' The host-option source is the ARKInfo.src file for an MDB backend, or a name
                ' built from this machine's name for SQL. rc selects how the row is produced.
                rc = GetReportHostInputOption(IIf(BackEndDatabase = DatabaseKind.MDB, NTFSAuditorCommon.mGlob.CurrentPath("ARKInfo.src", True), "NTFSSecurityAuditor-" & My.Computer.Name), _dbRecordset("Report Name").value, _taskName, profileName, profileType)

                ' A return code other than 0 or 1 leaves the row unexported and moves on.
                If rc = 0 Then

                    'The report is not generated but host list is available,now genarate the report
                    'and export/print it.
                    ExportSchedule(_taskName, _dbRecordset("Report Name").value, _dbRecordset("Export").value, _dbRecordset("Export Format").value, _dbRecordset("Print").value, _printerName, strResource, Nothing, IIf(BackEndDatabase = DatabaseKind.MDB, _dataHandler.DbName(strResource), _dataHandler.SingleSQLDbName(strResource)), _dbRecordset("Email").value, _dbRecordset("Email Format").value, _dbRecordset("To Address").value, _dbRecordset("From Address").value, _dbRecordset("Mail Subject").value, _dbRecordset("Mail Body").value, _dbRecordset("SMTP Server").value, _dbRecordset("Is Zip").value)
                ElseIf rc = 1 Then 'report options only available
                    PrepareStandardReportData(IIf(BackEndDatabase = DatabaseKind.MDB, _dataHandler.DbName(strResource), _dataHandler.SingleSQLDbName(strResource)), strResource, _dbRecordset("Report Name").value, gstrReportName, rc, profileName, profileType, Nothing, _dbRecordset("Export").value, _dbRecordset("Export Format").value, _dbRecordset("Print").value, _printerName, _dbRecordset("Email").value, _dbRecordset("Email Format").value, _dbRecordset("To Address").value, _dbRecordset("From Address").value, _dbRecordset("Mail Subject").value, _dbRecordset("Mail Body").value, _dbRecordset("SMTP Server").value, _dbRecordset("Is Zip").value)
                End If
                _dbRecordset.MoveNext()
            End While

            ' Runs once after the loop, using the resource left over from the last row processed.
            DropTaskSQLTables_test(_dataHandler.SingleSQLDbName(strResource))

            ' Removes every .ark file from the path set for the last row processed, which is the
            ' timestamped output folder.
            Kill(.GStr_Path & "*.ark")
        End With

    End Sub


End Class
