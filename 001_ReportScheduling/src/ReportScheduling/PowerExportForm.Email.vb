' Supports the export form's e-mail and scheduling options: it finds a report category from the
' scheduled-reports table, turns display names into e-mail addresses through the directory, checks
' a single From address, and enables or disables controls to match check boxes and option buttons.
' Mail settings are held in four form-level strings (server, from, subject, body).
' SetInitialEmailSettings fills them, and the Additional Settings dialog reads them and writes
' them back only when the user presses OK. From-address checks go through TryGetFromAddressBox or
' TryGetFromAddressText, which resolve a name if needed and then apply IsValidMailAddress. Many
' methods catch errors and write them to the log instead of raising them, so a failure leaves the
' earlier control and field state in place.
Option Strict Off
Option Explicit On
Namespace ReportScheduling
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Opens the TempScheduleInfo database for the current back end and reads every row of
	''' tblScheduledReports. It maps each "Report Name" to a category name and returns the category
	''' of the last row read. It returns an empty string if no row matched, the table is empty or
	''' nothing could be opened.
	''' </summary>
	Private Function GetReportCategory() As String
		
		' With Resume Next, a statement that fails is skipped. If an open call fails, its flag is
		' never assigned and stays False, so the later blocks are skipped.
		On Error Resume Next
		
		Dim connectionOpened As Boolean
		Dim connection As Object = Nothing
		Dim recordset As Object = Nothing
		connectionOpened = False
        Dim recordsetOpened As Boolean = False
        ' This is the result when neither back end applies, the connection fails or the loop never
        ' runs.
        GetReportCategory = String.Empty
        Dim tableresname As String = String.Empty
		
		' Only Access and SQL Server are handled. Any other value leaves connectionOpened
		' False and the function returns an empty string.
		If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			'Access
			connection = CreateObject("ADODB.Connection")
			connectionOpened = NTFSAuditorCommon.mGlob.OpenConnection(connection, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
		ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
			'sql server
			connectionOpened = DatabaseHelper.OpenDBConnectionEx(connection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
			' This name prefix is placed inside the brackets of the SQL Server query below to
			' build the full table name.
			tableresname = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
		End If
		
		If connectionOpened = True Then
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				'Access
				recordset = CreateObject("ADODB.Recordset")
				recordsetOpened = NTFSAuditorCommon.mGlob.OpenRecordSet(recordset, "Select * from [tblScheduledReports]", connection, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockReadOnly)
			ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
				'sqlserver
				recordsetOpened = NTFSAuditorCommon.mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & tableresname & "tblScheduledReports]")
			End If
			
			If recordsetOpened = True Then
				' Each row overwrites the result instead of adding to it. For rows Report1 then
				' Report16, the function returns "Shares and Resources".
				Do While Not recordset.EOF
					Select Case recordset.Fields("Report Name").Value
						Case "Report222", "Report211", "Report223", "Report212", "Report213", "Report214", "Report215", "Report224", "Report225"
							GetReportCategory = "Permissions"
						Case "Report16", "Report17", "Report302", "Report303", "Report304", "Report305"
							GetReportCategory = "Shares and Resources"
                        Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report114", "Report15", "Report301", "Report308", "Report318"
							GetReportCategory = "Users and Groups"
						Case "Report1", "Report2", "Report3", "Report4", "Report5", "Report6", "Report7"
							GetReportCategory = "Domains"
						' An unrecognised name clears any earlier match, so a final row such as
						' Report99 makes the whole result an empty string.
						Case Else
							GetReportCategory = ""
					End Select
					recordset.MoveNext()
				Loop 
				' The recordset is closed with the helper that belongs to the back end that opened
				' it. The same pairing applies to the connection below.
				If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
					'Access
					NTFSAuditorCommon.mGlob.CloseRecordset(recordset, True)
				Else
					'sqlserver
					DatabaseHelper.CloseRecordsetEx(recordset)
				End If
			End If
			' This runs whenever the connection opened, even if the recordset did not, so the
			' connection is not left open.
			If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
				'Access
				NTFSAuditorCommon.mGlob.CloseConnection(connection)
			Else
				'sqlserver
				DatabaseHelper.CloseDBConnectionEx(connection)
			End If
		End If
		
	End Function
	
	''' <summary>
	''' This handler and the four below all rebuild the schedule summary whenever a time or interval
	''' control changes.
	''' </summary>
	Private Sub OnStartTimeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles dtpStartTime.ValueChanged
		UpdateScheduleSummary()
	End Sub
	Private Sub OnWeekIntervalChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDWeek.ValueChanged
		UpdateScheduleSummary()
	End Sub
	Private Sub OnMonthDayChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDMonthDay.ValueChanged
		UpdateScheduleSummary()
    End Sub
	Private Sub OnDayIntervalChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDDay.ValueChanged
		UpdateScheduleSummary()
	End Sub
	Private Sub OnMinuteChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UDMin.ValueChanged
		UpdateScheduleSummary()
	End Sub
	
	Private Sub OnPanelPaint(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles fraScheduleSettings.Paint
		
	End Sub

    Private Sub TreeView1_AfterSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomainReports.AfterSelect
    End Sub

    ''' <summary>
    ''' Runs on cmdcheckname.Click and resolves the entries in
    ''' txttoaddress through the directory.
    ''' </summary>
    Private Sub ResolveDisplayNames(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdcheckname.Click
        Dim ADobject As Pelvera.DirectoryServices.ActiveDirectory = Nothing
        Try
            ' A new directory object is created on each click. Its third argument is the error-log
            ' path in the application folder.
            ADobject = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", String.Empty, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
            ADobject.GetDisplayNames(txttoaddress)
        Catch ex As Exception
            ' VB sets the Err object when an exception is caught, so its number and description
            ' describe the exception and are written to the log.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdCheckName_Click()")
        Finally
            ADobject = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Turns a semicolon-separated list of names into distinct e-mail addresses by looking up each
    ''' entry in the directory. Entries that resolve to nothing are dropped.
    ''' </summary>
    Public Function GetEmailAddress(ByVal displayname As String) As System.Collections.Generic.List(Of String)
        Dim ADobject As Pelvera.DirectoryServices.ActiveDirectory = Nothing
        Dim EmailAddressList As New System.Collections.Generic.List(Of String)
        Dim delimiter As String = ";"
        Try
            ADobject = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", String.Empty, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
            'EMAIL TO
            Dim StrNames() As String = displayname.Split(CType(delimiter, Char))
            For Each strName As String In StrNames
                ' Empty pieces, such as those from "a;;b" or a trailing ';', are skipped without a
                ' lookup.
                If Not String.IsNullOrEmpty(strName) Then
                    Dim mailaddress As String = String.Empty
                    ADobject.GetEMailAddressForADObjects(strName, mailaddress)
                    If Not String.IsNullOrEmpty(mailaddress) Then
                        ' Two names that resolve to the same mailbox add only one address. For
                        ' example, "x;y" where both map to one address gives a list of one.
                        If Not EmailAddressList.Contains(mailaddress) Then
                            EmailAddressList.Add(mailaddress)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' If a lookup throws, the addresses collected so far are still returned, because the
            ' Return follows the Try block.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "GetEmailAddress")
        End Try
        Return EmailAddressList
    End Function

    ''' <summary>
    ''' Shows the shared mail-settings dialog filled from the form-level strings. The strings and
    ''' the To box change only when the dialog returns OK; Cancel discards the edits.
    ''' </summary>
    Private Sub OnAdditionalSettingsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdditionalSettings.Click
        Try
            Dim ret As System.Windows.Forms.DialogResult = Nothing
            ' Outside Create mode, the stored strings always overwrite the dialog fields. In
            ' Create mode, the dialog instance keeps what it held the last time it was closed.
            If gTaskSettings.Mode <> "Create" Then
                _additionalMailSettings.txtMailServer.Text = strmailserver
                _additionalMailSettings.txtFromAddress.Text = strfromaddress
                _additionalMailSettings.txtSubject.Text = strmailsubject
                _additionalMailSettings.txtMailBody.Text = strmailbody
                _additionalMailSettings.txtToAddress.Text = txttoaddress.Text.Trim

                ret = _additionalMailSettings.ShowDialog()
                If (ret = Windows.Forms.DialogResult.OK) Then
                    strmailbody = _additionalMailSettings.txtMailBody.Text
                    strmailsubject = _additionalMailSettings.txtSubject.Text
                    strfromaddress = _additionalMailSettings.txtFromAddress.Text
                    strmailserver = _additionalMailSettings.txtMailServer.Text
                    txttoaddress.Text = _additionalMailSettings.txtToAddress.Text.Trim
                End If
            Else
                '::Loading THE FROM ADDRESS ON MODE CREATE
                If _additionalMailSettings.txtMailServer.Text = "" Or _additionalMailSettings.txtFromAddress.Text = "" Then
                    ' A blank server or From field is first refilled from the previously saved
                    ' mail settings.
                    GetPreviousSettings(_additionalMailSettings.txtMailServer.Text, _additionalMailSettings.txtFromAddress.Text)
                End If
                ' If either field is still blank, all four fields, including subject and body, are
                ' replaced from the form-level strings.
                If _additionalMailSettings.txtMailServer.Text = "" Or _additionalMailSettings.txtFromAddress.Text = "" Then
                    _additionalMailSettings.txtMailBody.Text = strmailbody
                    _additionalMailSettings.txtSubject.Text = strmailsubject
                    _additionalMailSettings.txtFromAddress.Text = strfromaddress
                    _additionalMailSettings.txtMailServer.Text = strmailserver
                End If
                ' The To list is copied into the dialog trimmed in both modes, and it is copied
                ' back trimmed on OK.
                _additionalMailSettings.txtToAddress.Text = txttoaddress.Text.Trim
                ret = _additionalMailSettings.ShowDialog()
                If (ret = Windows.Forms.DialogResult.OK) Then
                    strmailbody = _additionalMailSettings.txtMailBody.Text
                    strmailsubject = _additionalMailSettings.txtSubject.Text
                    strfromaddress = _additionalMailSettings.txtFromAddress.Text
                    strmailserver = _additionalMailSettings.txtMailServer.Text
                    txttoaddress.Text = _additionalMailSettings.txtToAddress.Text.Trim
                End If
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "cmdAdditionalSettings_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the seven e-mail controls to match the check box. EmailControls sets the
    ''' same seven controls, so the two lists must be changed together.
    ''' </summary>
    Private Sub OnEmailCheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkemail.CheckStateChanged
        Try
            Dim boolenable As Boolean
            If chkemail.Checked = True Then
                boolenable = True
            Else
                boolenable = False
            End If
            lbltoaddress.Enabled = boolenable
            txttoaddress.Enabled = boolenable
            cbofileformat.Enabled = boolenable
            lblexportformat.Enabled = boolenable
            cmdAdditionalSettings.Enabled = boolenable
            cmdcheckname.Enabled = boolenable
            chkcompress.Enabled = boolenable
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "chkemail_CheckStateChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Lets code elsewhere set the e-mail controls directly, for example when loading an existing
    ''' task, without changing the check box.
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
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "EmailControls")
        End Try
    End Sub

    ''' <summary>
    ''' Gives the four mail strings their starting values: server and From come from the saved
    ''' settings, while subject and body are fixed default text. In Create mode the Additional
    ''' Settings dialog falls back to these strings.
    ''' </summary>
    Public Sub SetInitialEmailSettings()
        Try
            GetPreviousSettings(strmailserver, strfromaddress)
            strmailsubject = "Reports generated by NTFS Security Auditor"
            strmailbody = "Please find the attached report generated by NTFS Security Auditor"
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "SetInitialEmailSettings")
        End Try

    End Sub

    ''' <summary>
    ''' Hides any tip balloon shown for the To box when it receives focus, so the message does not
    ''' stay over the field while the user types.
    ''' </summary>
    Private Sub HideEmailToolTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txttoaddress.GotFocus
        If ToolTip1.Active = True Then
            ToolTip1.Hide(txttoaddress)
        End If
    End Sub
    ''' <summary>
    ''' Reads a single From address from a TextBox and writes it to fromaddress. It returns True
    ''' only when the result is non-empty and passes IsValidMailAddress; otherwise it shows a tip on
    ''' the control and returns False.
    ''' </summary>
    Private Function TryGetFromAddressBox(ByVal Obj As System.Windows.Forms.TextBox, ByRef fromaddress As String) As Boolean
        Dim ADobject As Pelvera.DirectoryServices.ActiveDirectory = Nothing
        Dim valid As Boolean = False
        Try
            If Not String.IsNullOrEmpty(Obj.Text.Trim) Then
                ' A semicolon means several recipients, which a From address cannot hold, so the
                ' result is cleared and rejected.
                If Obj.Text.Contains(";") Then
                    fromaddress = String.Empty
                Else
                    If Obj.Text.Contains("@") Then
                        fromaddress = Obj.Text.Trim
                    Else
                        ' Text without '@' is treated as a directory name and looked up, and the
                        ' matching mail address is written into fromaddress.
                        ADobject = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", String.Empty, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                        ADobject.GetEMailAddressForADObjects(Obj.Text.Trim, fromaddress)
                    End If
                End If
                ' Addresses typed by the user and addresses found in the directory both go through
                ' the same format check.
                If IsValidMailAddress(fromaddress) = False Then
                    fromaddress = String.Empty
                End If
                ' Valid is set to True before the emptiness check, so only a non-empty, correctly
                ' formed address keeps it True.
                valid = True
                If String.IsNullOrEmpty(fromaddress) Then
                    ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", Obj, "E-mail", ToolTipIcon.Info)
                    ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", Obj, "E-mail", ToolTipIcon.Info)
                    valid = False
                End If
            Else
                ShowTip(ToolTip1, "Enter a value for From address.", Obj, "E-mail", ToolTipIcon.Info)
                ShowTip(ToolTip1, "Enter a value for From address.", Obj, "E-mail", ToolTipIcon.Info)
                valid = False
            End If
        Catch ex As Exception
            ' Any exception counts as invalid. The Finally block still copies valid into the
            ' return value.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "GetFromAddress")
            valid = False
        Finally
            TryGetFromAddressBox = valid
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as TryGetFromAddressBox, but takes a RichTextBox: the same semicolon,
    ''' '@', directory lookup and format rules, and the same tips on failure.
    ''' </summary>
    Private Function TryGetFromAddressText(ByVal Obj As System.Windows.Forms.RichTextBox, ByRef fromaddress As String) As Boolean
        Dim ADobject As Pelvera.DirectoryServices.ActiveDirectory = Nothing
        Dim valid As Boolean = False
        Try
            If Not String.IsNullOrEmpty(Obj.Text.Trim) Then
                If Obj.Text.Contains(";") Then
                    fromaddress = String.Empty
                Else
                    If Obj.Text.Contains("@") Then
                        fromaddress = Obj.Text.Trim
                    Else
                        ADobject = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Auditor", String.Empty, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True))
                        ADobject.GetEMailAddressForADObjects(Obj.Text.Trim, fromaddress)
                    End If
                End If
                If IsValidMailAddress(fromaddress) = False Then
                    fromaddress = String.Empty
                End If
                valid = True
                If String.IsNullOrEmpty(fromaddress) Then
                    ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", Obj, "E-mail", ToolTipIcon.Info)
                    ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", Obj, "E-mail", ToolTipIcon.Info)
                    valid = False
                End If
            Else
                ShowTip(ToolTip1, "Enter a value for From address.", Obj, "E-mail", ToolTipIcon.Info)
                ShowTip(ToolTip1, "Enter a value for From address.", Obj, "E-mail", ToolTipIcon.Info)
                valid = False
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "GetFromAddress")
            valid = False
        Finally
            TryGetFromAddressText = valid
        End Try
    End Function

    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean
        Dim valid As Boolean = False
        Dim value() As String = {}
        Try
            If Not String.IsNullOrEmpty(EmailAddress) Then
                EmailAddress = EmailAddress.Trim
                If Not EmailAddress.Contains("@") Then
                    ' Each GoTo leaves the Try block. The Finally block still runs and assigns
                    ' valid, which is still False, so every early exit returns False.
                    GoTo exitHandler
                End If
                If EmailAddress.StartsWith(".") Then
                    GoTo exitHandler
                End If
                If EmailAddress.EndsWith(".") Then
                    GoTo exitHandler
                End If
                If EmailAddress.Contains("..") Then
                    GoTo exitHandler
                End If
                If EmailAddress.StartsWith("@") Then
                    GoTo exitHandler
                End If
                If EmailAddress.EndsWith("@") Then
                    GoTo exitHandler
                End If
                value = EmailAddress.Split("@"c)
                If value.GetUpperBound(0) > 1 Then
                    GoTo exitHandler
                End If
                If Not value(1).Contains(".") Then
                    GoTo exitHandler
                End If
                If value(1).StartsWith("-") Then
                    GoTo exitHandler
                End If
                If value(0).EndsWith(".") Then
                    GoTo exitHandler
                End If
                valid = True
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "IsValidMailaddress")
            valid = False
        Finally
            IsValidMailAddress = valid
        End Try
exitHandler:
    End Function
    ''' <summary>
    ''' Returns True when a tree node's text is one of the eight fixed top-level report group names.
    ''' The check is exact and case-sensitive, so any other text is not a root.
    ''' </summary>
    Public Function IsRootNode(ByVal name As String) As Boolean
        Dim valid As Boolean
        Try

            Select Case name
                Case "Domain Reports", "Domains", "Server Reports", "Users and Groups", "Policies", "Events", "Services", "Shares and Resources"
                    valid = True

                Case Else
                    valid = False

            End Select
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "IsRootNode")
        End Try
        IsRootNode = valid
    End Function
	
	''' <summary>
	''' This list holds three of the names IsRootNode accepts, and they match three categories that
	''' GetReportCategory returns. "Permissions" appears in neither list.
	''' </summary>
	Public Function IsRootNode_Builtin(ByVal name As String) As Boolean
        Dim valid As Boolean
        Try
            Select Case name
                Case "Domains", "Users and Groups", "Shares and Resources"
                    valid = True
                Case Else
                    valid = False
            End Select
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "IsRootNode_Builtin")
        End Try
        IsRootNode_Builtin = valid
    End Function

    ''' <summary>
    ''' One handler serves all three option buttons. It enables the profile controls for the chosen
    ''' option and then decides whether Next can be pressed.
    ''' </summary>
    Private Sub OnSelectionModeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSelectScanProfile.CheckedChanged, optSelectServer.CheckedChanged, optProfUserGroup.CheckedChanged
        Try
            cboSavedProfiles.Enabled = optSelectScanProfile.Checked
            cmdNewProfile.Enabled = optSelectScanProfile.Checked
            cmdEditProfile.Enabled = optSelectScanProfile.Checked
            ' Add Domain follows the server enumeration mode, not the selected option. It is
            ' enabled only when servers are listed from Active Directory.
            cmdAddDomain.Enabled = CBool(IIf(NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory, True, False))
            cboSavedAccProfile.Enabled = optProfUserGroup.Checked
            cmdNewAccountProf.Enabled = optProfUserGroup.Checked
            cmdEditAccountProf.Enabled = optProfUserGroup.Checked
            If optSelectServer.Checked = True Then
                ' Weekly allows Next only when AnyNodeChecked returns True for tvwUserListServers.
                cmdNext.Enabled = AnyNodeChecked(tvwUserListServers)
            ElseIf optSelectScanProfile.Checked = True Then
                ' The placeholder entry counts as no choice, so Next stays disabled until a real
                ' saved profile is selected.
                If (cboSavedProfiles.SelectedItem.ToString() <> "--Select a Profile--") Then
                    cmdNext.Enabled = True
                Else
                    cmdNext.Enabled = False
                End If
            ElseIf optProfUserGroup.Checked = True Then
                If (cboSavedAccProfile.SelectedItem.ToString() <> "--Select a Profile--") Then
                    cmdNext.Enabled = True
                Else
                    cmdNext.Enabled = False
                End If
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmPowerExport", "optSelectServer_CheckedChanged")
        End Try
    End Sub


End Class
End Namespace
