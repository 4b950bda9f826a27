' Handles part of a scheduling form for archive exports: it loads UNC folder paths from a text
' file into the folder list, sends clicks on the report summary grid to the host-selection dialog,
' and collects e-mail delivery settings. The grid's mouse-move handler sets a hand cursor, and the
' click handler acts only when that cursor is showing, so the two handlers must agree on which
' cells can be clicked. Mail server, sender, subject and body are kept in form-level strings.
' SetInitialEmailSettings seeds them and AdditionalSettingsClick edits them through a separate
' settings dialog. Addresses are resolved through the directory or checked against the rules in
' IsValidMailAddress.
Option Strict Off
Option Explicit On

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True if at least one valid UNC path was added and checked in lvwFolders. Lines that
    ''' fail IsValidUNCPath are skipped without any message. An empty file name returns False
    ''' without opening anything.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo Err_Handler

        Dim lngFileNumber As Short
        Dim strLine As String = ""
        Dim blnImported As Boolean

        If ISEmpty(strFilePathName) = False Then
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            ' lngFileNumber stays 0 until FreeFile succeeds, and CleanUp relies on that to decide
            ' whether there is a file to close.
            lngFileNumber = FreeFile()
            FileOpen(lngFileNumber, strFilePathName, OpenMode.Input)

            Do While EOF(lngFileNumber) = False
                ' Input reads one comma-delimited field, not a whole line, so a path that contains
                ' a comma arrives in pieces and each piece is validated on its own.
                Input(lngFileNumber, strLine)
                strLine = Trim(strLine)
                ' Only one trailing backslash is removed: "\\srv01\data\" becomes "\\srv01\data",
                ' while "\\srv01\data\\" keeps one backslash and then has to pass IsValidUNCPath.
                If Microsoft.VisualBasic.Right(strLine, 1) = "\" Then
                    strLine = Mid(strLine, 1, Len(strLine) - 1)
                End If

                If IsValidUNCPath(strLine) = True Then

                    If mobjProcessingDialog IsNot Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strLine)
                    End If

                    Dim strComputer As String = String.Empty
                    Dim strdomain As String = String.Empty
                    Dim strKey As String = String.Empty
                    Dim objData As Object = Nothing
                    strdomain = String.Empty
                    objData = Nothing
                    ' The host part of the path is extracted so its domain can be looked up. The
                    ' form handle is passed so the lookup can show UI owned by this form.
                    GetComputerNameFromUncPath(strLine, strComputer)

                    If GetComputerDomainName(strComputer, Nothing, Nothing, True, Handle.ToInt32(), strdomain, strKey, objData) = True Then
                        If ISEmpty(strdomain) = False And ISEmpty(strKey) = False Then
                            Dim strDoaminKey As String = String.Empty
                            ' The folder is tagged "D" + domain + "\" + key only when both parts
                            ' came back non-empty. Otherwise it is added with an empty tag, the
                            ' same as when the lookup fails.
                            strDoaminKey = "D" & strdomain & "\" & strKey
                            AddFolderItem(lvwFolders, strLine, _folderCache, strDoaminKey)
                        Else
                            AddFolderItem(lvwFolders, strLine, _folderCache, "")
                        End If
                    Else
                        AddFolderItem(lvwFolders, strLine, _folderCache, "")
                    End If

                    ' The new item is looked up by the lower-cased path, so this line depends on
                    ' AddFolderItem keying items that way.
                    lvwFolders.Items(LCase(strLine)).Checked = True
                    blnImported = True

                End If


            Loop

        End If
CleanUp:

        ' CleanUp runs on both the normal path and the error path, so the file is closed and the
        ' wait cursor is cleared either way.
        If lngFileNumber <> 0 Then
            FileClose(lngFileNumber)
        End If

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

        ImportUNCFolderPathListFromFile = blnImported
        Exit Function
' Any error is logged and the whole import is reported as failed, even if earlier paths were
' already added to the list.
Err_Handler:
        NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmArchiveExport", "ImportUNCFolderPathListFromFile")
        blnImported = False
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Clears all seven weekday boxes, chkday0 through chkday6.
    ''' </summary>
    Private Sub ClearDayChecks()
        chkday0.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday1.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday2.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday3.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday4.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday5.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday6.CheckState = System.Windows.Forms.CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Acts only when OnSummaryCellMouseMove has set the hand cursor, meaning the pointer is over
    ''' column 1, or over column 2 with both action flags on. It passes the chosen report to
    ''' ReportHostsForm through its shared fields and then opens that form modally.
    ''' </summary>
    Private Sub OnSummaryCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdSummary.CellContentClick
        If grdSummary.Cursor = Cursors.Hand Then
            Dim strInternalTabName As String
            ' For built-in reports the row Tag holds the report number, so Tag 16 gives
            ' "Report16". Standard reports map the display name in column 0 to their internal tab
            ' name instead.
            If _isStandardReport = False Then
                strInternalTabName = "Report" & grdSummary.CurrentRow.Tag
            Else
                strInternalTabName = grdSummary.CurrentRow.Cells(0).Value
                strInternalTabName = GetInternalTabNameFromDisplayTabName(strInternalTabName)
            End If
            ReportHostsForm.gstrReportID = strInternalTabName
            ReportHostsForm.gblnIsForSchdule = True
            ReportHostsForm.gTaskType = IIf(_isStandardReport, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard, NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeBuiltin)
            ReportHostsForm.gstrReportTitle = grdSummary.CurrentRow.Cells(0).Value
            ReportHostsForm.gstrTaskName = Trim(TxtTaskName.Text)


            ' If actions are disabled, default host selection is always used. If cell actions are
            ' on, column 1 selects users and groups and column 2 selects shared folders. Compact
            ' mode always selects shared folders. When none of these applies, gCurrentAction keeps
            ' its previous value.
            If _actionsEnabled = False Then
                ReportHostsForm.gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection
            ElseIf _cellActionsEnabled = True Then
                If e.ColumnIndex = 1 Then
                    ReportHostsForm.gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection
                ElseIf e.ColumnIndex = 2 Then
                    ReportHostsForm.gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
                End If
            ElseIf _compactReportMode = True Then
                ReportHostsForm.gCurrentAction = NTFSAuditorCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
            End If

            ' ShowDialog blocks until the hosts dialog closes. The reference is then cleared so
            ' the next click starts from a new instance.
            ReportHostsForm.ShowDialog()
            ReportHostsForm = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Errors are ignored so that moving the pointer can never interrupt the user. RowIndex -1 is
    ''' the header row, which never gets the hand cursor.
    ''' </summary>
    Private Sub OnSummaryCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdSummary.CellMouseMove
        On Error Resume Next
        Dim iColumn As Integer
        iColumn = e.ColumnIndex
        Dim gr As System.Drawing.Graphics = grdSummary.CreateGraphics()
        Dim grid As System.Windows.Forms.DataGridView = CType(grdSummary, System.Windows.Forms.DataGridView)


        ' Column 1 is always clickable. Column 2 is clickable only when both _actionsEnabled and
        ' _cellActionsEnabled are True.
        If iColumn = 1 And e.RowIndex <> -1 Then
            grid.Cursor = Cursors.Hand
        ElseIf iColumn = 2 And e.RowIndex <> -1 Then
            grid.Cursor = Cursors.Default
            If _actionsEnabled = True Then
                If _cellActionsEnabled = True Then
                    grid.Cursor = Cursors.Hand
                End If
            End If
        Else
            grid.Cursor = Cursors.Default
        End If
        grid = Nothing
        gr.Dispose()
        gr = Nothing
    End Sub

    ''' <summary>
    ''' Returns the category for the scheduled reports held in the TempScheduleInfo store. It
    ''' returns "" if the store or recordset cannot be opened, if the table has no rows, or if any
    ''' error is swallowed by Resume Next.
    ''' </summary>
    Private Function GetReportCategory() As String
        On Error Resume Next
        Dim objDBConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        GetReportCategory = ""

        objDBConnection = CreateObject("ADODB.Connection")

        If OpenBackEndStore(objDBConnection, "TempScheduleInfo") Then
            objRecordSet = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objRecordSet, "Select * from [" & BackEndTablePrefix("TempScheduleInfo") & "tblScheduledReports]", objDBConnection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly) = True Then
                Do While objRecordSet.EOF = False

                    ' Every branch, Case Else included, leaves the loop, so only the first row's
                    ' "Report Name" decides the result. For example, "Report302" gives "Shares and
                    ' Resources".
                    Select Case objRecordSet.Fields("Report Name").Value
                        Case "Report222", "Report211", "Report223", "Report212", "Report213", "Report214", "Report215", "Report224", "Report225"
                            GetReportCategory = "Permissions"
                            Exit Do
                        Case "Report16", "Report17", "Report302", "Report303", "Report304", "Report305"
                            GetReportCategory = "Shares and Resources"
                            Exit Do
                        Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report114", "Report15", "Report301", "Report308", "Report318"
                            GetReportCategory = "Users and Groups"
                            Exit Do
                        Case "Report1", "Report2", "Report3", "Report4", "Report5", "Report6", "Report7"
                            GetReportCategory = "Domains"
                            Exit Do
                        Case Else
                            GetReportCategory = ""
                            Exit Do
                    End Select
                    objRecordSet.MoveNext()
                Loop
                CloseRecordset(objRecordSet, True)
            End If
            CloseConnection(objDBConnection)
        End If

        Return GetReportCategory
    End Function

    ''' <summary>
    ''' Each schedule control calls UpdateScheduleSummary, so the summary text follows every change
    ''' to the time or interval.
    ''' </summary>
    Private Sub OnStartTimeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpStartTime.ValueChanged
        UpdateScheduleSummary()
    End Sub

    Private Sub OnWeekIntervalChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDWeek.ValueChanged
        UpdateScheduleSummary()
    End Sub

    Private Sub OnMonthDayChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDMonthDay.ValueChanged
        UpdateScheduleSummary()
    End Sub

    Private Sub OnDayIntervalChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDDay.ValueChanged
        UpdateScheduleSummary()
    End Sub

    Private Sub OnMinuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UDMin.ValueChanged
        UpdateScheduleSummary()
    End Sub

    Private Sub OnSummaryPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles fraScheduleSettings.Paint

    End Sub

    Private Sub tvwDomainReports_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomainReports.AfterSelect

    End Sub


    ''' <summary>
    ''' Resolves the names typed in txttoaddress through the directory. Failures are only logged.
    ''' </summary>
    Private Sub ResolveDisplayNames(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdcheckname.Click
        Dim objActiveDirectory As Pelvera.DirectoryServices.ActiveDirectory
        Try
            objActiveDirectory = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", "NTFSSecurityAuditor", NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
            objActiveDirectory.GetDisplayNames(txttoaddress)
        Catch ex As Exception
            ' Inside a Catch, the Err object holds the caught exception, so Err.Number and
            ' Err.Description describe the failure that happened here.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "cmdCheckName_Click()")
        Finally
            objActiveDirectory = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Splits the string on ";" and resolves each name to an e-mail address through the directory.
    ''' Empty entries and names that do not resolve are dropped. Duplicates are removed with a
    ''' case-sensitive comparison, so "Ann;Bob;Ann" gives at most two addresses.
    ''' </summary>
    Public Function GetEmailAddress(ByVal displayname As String) As List(Of String)
        Dim strEMailAddress As New List(Of String)
        Dim strSplitby As String = ";"
        Dim strNames() As String
        Dim strName As String
        Dim Emailaddress As String

        Dim objActiveDirectory As Pelvera.DirectoryServices.ActiveDirectory

        Try

            objActiveDirectory = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", "NTFSSecurityAuditor", NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))

            strNames = displayname.Split(CType(strSplitby, Char))

            For Each strName In strNames
                ' Only empty entries are skipped, such as the one left by a trailing ";". An entry
                ' made only of spaces is still sent to the lookup.
                If Not String.IsNullOrEmpty(strName) Then
                    Emailaddress = String.Empty
                    objActiveDirectory.GetEMailAddressForADObjects(strName, Emailaddress)
                    If Not String.IsNullOrEmpty(Emailaddress) Then
                        If strEMailAddress.Contains(Emailaddress) = False Then
                            strEMailAddress.Add(Emailaddress)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "GetEmailAddress")
        End Try
        Return strEMailAddress
    End Function

    ''' <summary>
    ''' When the dialog is closed with OK, its five fields are copied back into the form's mail
    ''' strings and txttoaddress. Cancel leaves them unchanged.
    ''' </summary>
    Private Sub AdditionalSettingsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdditionalSettings.Click
        Dim dlgresult As System.Windows.Forms.DialogResult
        Try
            ' In any mode other than "Create", the dialog is filled straight from the form's
            ' current strings.
            If gTaskSettings.Mode <> "Create" Then
                _mailSettingsForm.txtMailServer.Text = strmailserver
                _mailSettingsForm.txtFromAddress.Text = strfromaddress
                _mailSettingsForm.txtSubject.Text = strmailsubject
                _mailSettingsForm.txtMailBody.Text = strmailbody
                _mailSettingsForm.txtToAddress.Text = txttoaddress.Text.Trim

                dlgresult = _mailSettingsForm.ShowDialog()
                If dlgresult = System.Windows.Forms.DialogResult.OK Then
                    strmailbody = _mailSettingsForm.txtMailBody.Text
                    strmailsubject = _mailSettingsForm.txtSubject.Text
                    strfromaddress = _mailSettingsForm.txtFromAddress.Text
                    strmailserver = _mailSettingsForm.txtMailServer.Text
                    txttoaddress.Text = _mailSettingsForm.txtToAddress.Text.Trim
                End If
            Else
                ' The two dialog Text properties are passed ByRef, which VB copies back after the
                ' call, so GetPreviousSettings can fill them in.
                If _mailSettingsForm.txtMailServer.Text = "" Or _mailSettingsForm.txtFromAddress.Text = "" Then
                    GetPreviousSettings(_mailSettingsForm.txtMailServer.Text, _mailSettingsForm.txtFromAddress.Text)
                End If

                ' If the saved settings still leave the server or sender blank, all four fields
                ' are loaded from the form's strings.
                If _mailSettingsForm.txtMailServer.Text = "" Or _mailSettingsForm.txtFromAddress.Text = "" Then
                    _mailSettingsForm.txtMailBody.Text = strmailbody
                    _mailSettingsForm.txtSubject.Text = strmailsubject
                    _mailSettingsForm.txtFromAddress.Text = strfromaddress
                    _mailSettingsForm.txtMailServer.Text = strmailserver


                End If
                ' The recipient list is shared with txttoaddress in both directions, trimmed
                ' each way.
                _mailSettingsForm.txtToAddress.Text = txttoaddress.Text.Trim
                dlgresult = _mailSettingsForm.ShowDialog()
                If dlgresult = System.Windows.Forms.DialogResult.OK Then
                    strmailbody = _mailSettingsForm.txtMailBody.Text
                    strmailsubject = _mailSettingsForm.txtSubject.Text
                    strfromaddress = _mailSettingsForm.txtFromAddress.Text
                    strmailserver = _mailSettingsForm.txtMailServer.Text
                    txttoaddress.Text = _mailSettingsForm.txtToAddress.Text.Trim
                End If
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "cmdAdditionalSettings_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the seven e-mail controls together to match the checkbox. EmailControls
    ''' must keep the same control set.
    ''' </summary>
    Private Sub EmailEnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkemail.CheckStateChanged
        Try
            Dim blnstate As Boolean
            If chkemail.Checked Then
                blnstate = True
            Else
                blnstate = False
            End If

            lbltoaddress.Enabled = blnstate
            txttoaddress.Enabled = blnstate
            cbofileformat.Enabled = blnstate
            lblexportformat.Enabled = blnstate
            cmdAdditionalSettings.Enabled = blnstate
            cmdcheckname.Enabled = blnstate
            chkcompress.Enabled = blnstate

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "chkemail_CheckStateChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Lets other code set the state of the e-mail controls directly, using the same seven controls
    ''' as EmailEnabledChanged.
    ''' </summary>
    Public Sub EmailControls(ByVal blnenable As Boolean)
        Try
            lbltoaddress.Enabled = blnenable
            txttoaddress.Enabled = blnenable
            cbofileformat.Enabled = blnenable
            lblexportformat.Enabled = blnenable
            cmdAdditionalSettings.Enabled = blnenable
            cmdcheckname.Enabled = blnenable
            chkcompress.Enabled = blnenable
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "EmailControls")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the saved server and sender into the form strings and sets the default subject and
    ''' body. AdditionalSettingsClick later shows these values.
    ''' </summary>
    Public Sub SetInitialEmailSettings()
        Try
            GetPreviousSettings(strmailserver, strfromaddress)
            strmailsubject = "Reports generated by NTFS Security Auditor"
            strmailbody = "Please find the attached report generated by NTFS Security Auditor"
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "SetInitialEmailSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Hides any validation tip left on txttoaddress when the user returns to that field.
    ''' </summary>
    Private Sub HideToolTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles txttoaddress.GotFocus
        If ToolTip1.Active Then
            ToolTip1.Hide(txttoaddress)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if strAddress ends up holding an address that passes IsValidMailAddress.
    ''' On failure the tip is shown on ctlAddress. The overload below repeats the same logic for a
    ''' RichTextBox.
    ''' </summary>
    Private Function ValidateFromAddress(ByVal ctlAddress As System.Windows.Forms.TextBox, ByRef strAddress As String) As Boolean
        Dim blnReturnValue As Boolean = False
        Dim objAD As Pelvera.DirectoryServices.ActiveDirectory
        Try
            If String.IsNullOrEmpty(ctlAddress.Text.Trim()) = False Then
                If ctlAddress.Text.Contains(";") = True Then
                    strAddress = String.Empty
                ElseIf ctlAddress.Text.Contains("@") = True Then
                    strAddress = ctlAddress.Text.Trim()
                Else
                    objAD = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", "NTFSSecurityAuditor", NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                    objAD.GetEMailAddressForADObjects(ctlAddress.Text.Trim(), strAddress)
                End If
                ' An address found in the directory is also checked against the format rules, so a
                ' malformed directory entry is still rejected.
                If IsValidMailAddress(strAddress) = False Then
                    strAddress = String.Empty
                End If
                blnReturnValue = True
                If String.IsNullOrEmpty(strAddress) = True Then
                    ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", ctlAddress, "E-mail", ToolTipIcon.Info)
                    ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", ctlAddress, "E-mail", ToolTipIcon.Info)
                    blnReturnValue = False
                End If
            Else
                ' Blank or whitespace-only input gets its own tip asking for a value, instead of
                ' the format tip.
                ShowTip(ToolTip1, "Enter a value for From address.", ctlAddress, "E-mail", ToolTipIcon.Info)
                ShowTip(ToolTip1, "Enter a value for From address.", ctlAddress, "E-mail", ToolTipIcon.Info)
                blnReturnValue = False
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "GetFromAddress")
            blnReturnValue = False
        Finally
            ValidateFromAddress = blnReturnValue
        End Try
    End Function

    ''' <summary>
    ''' Same rules as the TextBox overload above. Both must be changed together.
    ''' </summary>
    Private Function ValidateFromAddress(ByVal ctlAddress As System.Windows.Forms.RichTextBox, ByRef strAddress As String) As Boolean
        Dim blnReturnValue As Boolean = False
        Dim objAD As Pelvera.DirectoryServices.ActiveDirectory
        Try
            If String.IsNullOrEmpty(ctlAddress.Text.Trim()) = False Then
                If ctlAddress.Text.Contains(";") = True Then
                    strAddress = String.Empty
                ElseIf ctlAddress.Text.Contains("@") = True Then
                    strAddress = ctlAddress.Text.Trim()
                Else
                    objAD = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", "NTFSSecurityAuditor", NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                    objAD.GetEMailAddressForADObjects(ctlAddress.Text.Trim(), strAddress)
                End If
                If IsValidMailAddress(strAddress) = False Then
                    strAddress = String.Empty
                End If
                blnReturnValue = True
                If String.IsNullOrEmpty(strAddress) = True Then
                    ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", ctlAddress, "E-mail", ToolTipIcon.Info)
                    ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", ctlAddress, "E-mail", ToolTipIcon.Info)
                    blnReturnValue = False
                End If
            Else
                ShowTip(ToolTip1, "Enter a value for From address.", ctlAddress, "E-mail", ToolTipIcon.Info)
                ShowTip(ToolTip1, "Enter a value for From address.", ctlAddress, "E-mail", ToolTipIcon.Info)
                blnReturnValue = False
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "GetFromAddress")
            blnReturnValue = False
        Finally
            ValidateFromAddress = blnReturnValue
        End Try
    End Function

    ''' <summary>
    ''' Applies simple format rules after trimming. Null or empty input returns False. Each GoTo
    ''' leaves the Try, and that still runs Finally, so the result is False unless every check
    ''' passes.
    ''' </summary>
    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean

        Dim blnReturnValue As Boolean = False
        Dim strArray() As String = {}

        Try

            If String.IsNullOrEmpty(EmailAddress) = False Then


                EmailAddress = EmailAddress.Trim()
                If EmailAddress.Contains("@") = False Then
                    GoTo returnvalue
                End If

                If EmailAddress.StartsWith(".") = True Then
                    GoTo returnvalue
                End If


                If EmailAddress.EndsWith(".") = True Then
                    GoTo returnvalue
                End If

                If EmailAddress.Contains("..") = True Then
                    GoTo returnvalue
                End If

                If EmailAddress.StartsWith("@") = True Then
                    GoTo returnvalue
                End If

                If EmailAddress.EndsWith("@") = True Then
                    GoTo returnvalue
                End If

                strArray = EmailAddress.Split("@")
                If strArray.GetUpperBound(0) > 1 Then
                    GoTo returnvalue
                End If

                ' The domain needs at least one dot and may not start with "-". So "a@localhost"
                ' and "a@-x.com" both fail.
                If strArray(1).Contains(".") = False Then
                    GoTo returnvalue
                End If

                If strArray(1).StartsWith("-") = True Then
                    GoTo returnvalue
                End If

                If strArray(0).EndsWith(".") = True Then
                    GoTo returnvalue
                End If

                blnReturnValue = True

            End If

        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmArchiveExport", "IsValidMailaddress")
            blnReturnValue = False

        Finally

            IsValidMailAddress = blnReturnValue
        End Try

' Checks that fail jump to this label. The Finally block has already assigned the result before
' control gets here.
returnvalue:

    End Function

End Class
End Namespace
