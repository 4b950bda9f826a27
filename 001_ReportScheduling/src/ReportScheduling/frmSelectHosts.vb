Namespace ReportScheduling
''' <summary>
''' Domains report: which servers of the selected domain are scanned - all of them, the servers
''' chosen here (through ChooseComputersForm, into lstFavourites; saved as the domain's
''' tblDomainSummaryHostsList, which 005's Domain.Collect reads for option 1) or a scan profile's
''' computers (saved as its rows of tblProfileComputerList, read for option 2). OK hands ScanOption (0, 1, 2) and ScanProfileName to the report window; Cancel marks it
''' canceled. ShowReport opens it as the default instance.
''' </summary>
Friend Class frmSelectHosts
    Inherits System.Windows.Forms.Form

    Friend WithEvents optAll As New RadioButton With {.Text = "&All servers of the domain", .Checked = True, .AutoSize = True}
    Friend WithEvents optSelected As New RadioButton With {.Text = "&Selected servers:", .AutoSize = True}
    Friend WithEvents lstFavourites As New ListBox
    Friend WithEvents cmdSelect As New Button With {.Text = "S&elect..."}
    Friend WithEvents optProfile As New RadioButton With {.Text = "Scan &profile:", .AutoSize = True}
    Friend WithEvents cboProfiles As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents cmdOK As New Button With {.Text = "&OK"}
    Friend WithEvents cmdCancel As New Button With {.Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Name = "frmSelectHosts"
        Me.Text = "Select Servers"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(380, 300)
        optAll.Location = New Point(12, 12)
        optSelected.Location = New Point(12, 40)
        lstFavourites.SetBounds(30, 64, 256, 130)
        cmdSelect.SetBounds(293, 64, 75, 25)
        optProfile.Location = New Point(12, 206)
        cboProfiles.SetBounds(30, 230, 338, 21)
        cmdOK.SetBounds(212, 265, 75, 25) : cmdCancel.SetBounds(293, 265, 75, 25)
        Me.Controls.AddRange(New Control() {optAll, optSelected, lstFavourites, cmdSelect, optProfile, cboProfiles, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK : Me.CancelButton = cmdCancel
    End Sub

    Private Sub frmSelectHosts_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The domain is read from the shared data handler, the same value that cmdSelect and both
        ' saves use.
        Me.Text = "Select Servers for " & NTFSAuditorCommon.mGlob.Quotes(StartupHelpers.GObj_DataHandler.GStr_Domain)
        DomainTreeForms.DomainScanFunctions.LoadSavedProfiles(cboProfiles, NTFSAuditorCommon.mGlob.CurrentPath("NTFSSecurityAuditorErrorLog.Log", True), NTFSAuditorCommon.mGlob.CurrentPathNew("", True))
        ' Sets the initial enabled state for the default All option, since no option change has
        ' applied it yet.
        UpdateControls()
    End Sub

    Private Sub UpdateControls() Handles optAll.CheckedChanged, optSelected.CheckedChanged, optProfile.CheckedChanged
        lstFavourites.Enabled = optSelected.Checked : cmdSelect.Enabled = optSelected.Checked
        cboProfiles.Enabled = optProfile.Checked
    End Sub

    Private Sub cmdSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSelect.Click
        ' ShowDialog is modal, so the chosen servers are in lstFavourites by the time it returns.
        With ChooseComputersForm
            .GStr_SrcFrmName = "frmSelectHosts"
            .GStrDomainName = StartupHelpers.GObj_DataHandler.GStr_Domain
            .ShowDialog()
        End With
        ' Clearing the default instance makes the next Select... open a fresh ChooseComputersForm.
        ChooseComputersForm = Nothing
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' The report window is held as Object, so ScanOption, ScanProfileName and IsCancelled are
        ' resolved late-bound at run time.
        Dim frmReport As Object = StartupHelpers.GObj_DataHandler.GFrm
        If optSelected.Checked And lstFavourites.Items.Count = 0 Then
            MessageBox.Show("Select at least one server.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The profile list's placeholder entry counts as no profile selected.
        If optProfile.Checked And (cboProfiles.SelectedIndex < 0 OrElse cboProfiles.Text = NTFSAuditorCommon.mVariables.NO_SCAN_PROFILE_APPLIED) Then
            MessageBox.Show("Select a scan profile.", "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Hosts are saved before the report window is told option 1, so the collector finds the
        ' new list.
        If optSelected.Checked Then SaveSelectedHosts()
        ' The profile's computers in this domain, which the collector reads for option 2.
        Dim ocn As NTFSAuditorManager.DataHandler = StartupHelpers.GObj_DataHandler
        If optProfile.Checked Then
            ' The profile's rows go to the MDB file, or on SQL back ends to the single Domains
            ' database, using its table prefix.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                DatabaseHelper.SaveComputerListForScanProfile(ocn.DbName("Domains"), cboProfiles.Text, ocn.GStr_Domain)
            Else
                DatabaseHelper.SaveComputerListForScanProfileSQL(ocn.SingleSQLDbName("Domains"), cboProfiles.Text, ocn.GStr_Domain, ocn.GetTableResName("Domains"))
            End If
        End If
        ' Maps the options to 0 for all, 1 for selected and 2 for profile. The profile name is
        ' passed only for option 2.
        frmReport.ScanOption = IIf(optAll.Checked, 0, IIf(optSelected.Checked, 1, 2))
        frmReport.ScanProfileName = IIf(optProfile.Checked, cboProfiles.Text, "")
        frmReport.IsCancelled = False
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        ' The button's DialogResult closes the dialog after this handler; Esc also runs it, since
        ' it is the CancelButton.
        StartupHelpers.GObj_DataHandler.GFrm.IsCancelled = True
    End Sub

    ''' <summary>
    ''' The chosen servers become the domain's host list in the Domains store, replacing the last
    ''' choice.
    ''' </summary>
    Private Sub SaveSelectedHosts()
        Dim ocn As NTFSAuditorManager.DataHandler = StartupHelpers.GObj_DataHandler
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strTable As String = "tblDomainSummaryHostsList"
        Try
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                cn = CreateObject("ADODB.Connection")
                ' An Exit Sub inside the Try still runs the Finally block, which closes whatever
                ' was opened.
                If Not NTFSAuditorCommon.mGlob.OpenConnection(cn, ocn.DbName("Domains")) Then Exit Sub
            Else
                If Not NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cn, ocn.SingleSQLDbName("Domains")) Then Exit Sub
                ' On SQL back ends the Domains prefix is prepended, giving the table's name inside
                ' the shared database.
                strTable = ocn.GetTableResName("Domains") & strTable
            End If
            Dim cmd As Object = CreateObject("ADODB.Command")
            cmd.ActiveConnection = cn
            ' Only this domain's rows are deleted, so other domains keep their host lists.
            cmd.CommandText = "Delete from [" & strTable & "] Where [Domain Name] = ?"
            ' The domain is bound to the ? placeholder instead of being pasted into the SQL, so
            ' quotes in its name cannot break the statement.
            cmd.Parameters.Append(cmd.CreateParameter("Domain", 200, 1, 255, ocn.GStr_Domain))
            cmd.Execute()
            rs = CreateObject("ADODB.Recordset")
            ' Where 1=2 returns no rows; the recordset only supplies the table's columns for
            ' AddNew.
            If Not NTFSAuditorCommon.mGlob.OpenRecordSet(rs, "Select * from [" & strTable & "] Where 1=2", cn, NTFSAuditorCommon.mGlob.CursorTypeEnum.adOpenDynamic, NTFSAuditorCommon.mGlob.LockTypeEnum.adLockOptimistic) Then Exit Sub
            ' Writes one row per listed server, each saved by its own Update.
            For Each strHost As String In lstFavourites.Items
                rs.AddNew()
                rs("Domain Name").Value = ocn.GStr_Domain
                rs("Host Name").Value = strHost
                rs.Update()
            Next
        Catch ex As Exception
            ' Errors are logged and not rethrown, so cmdOK_Click carries on either way.
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSAUDITOR-Main-frmSelectHosts", "SaveSelectedHosts")
        Finally
            ' Each handle is closed with the helper that matches how it was opened, chosen by the
            ' same back-end test.
            If rs IsNot Nothing Then NTFSAuditorCommon.mGlob.CloseRecordset(rs, True)
            If cn IsNot Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    NTFSAuditorCommon.mGlob.CloseConnection(cn)
                Else
                    NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cn)
                End If
            End If
        End Try
    End Sub
End Class
End Namespace
