' Binds to an Active Directory forest through a domain controller, using either the current logon
' or a typed user name and password, and records the connection. Load fills the user list from
' saved profiles plus the current Windows user and applies the "connect as" check box state. In
' edit mode it also pre-fills the locked DC name and the stored credentials. OK validates the
' fields, then has the status updater start a "MakeConnection" process. Its ProcessStart event
' runs ConnectToDCWithUpdater, which binds, refreshes saved profiles, ensures the settings XML
' file exists and saves the connection before closing with OK. ConnectInfo supplies the mode and
' DC name that these steps share.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Data
Imports System.DirectoryServices
Imports Pelvera.Office.Application.UI

Public Class frmForestEnumeration

    ''' <summary>
    ''' Shown in lblDescription when the form loads.
    ''' </summary>
    Public Const DESCRIPTION As String = "Specify a Domain Controller name." & _
    "The DC Name will be used to retrieve domains present in the forest." & _
                                        "Check 'Log on using current user' to specify alternate credentials for connecting to the forest."

    ''' <summary>
    ''' Each WriteToLog call in this class passes this as the source module, together with the
    ''' method name.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-frmEnumeration"

    ''' <summary>
    ''' Declared WithEvents so that its ProcessStart event reaches Updater_ProcessStart. Its
    ''' UpdaterUI is passed to the binding and save calls, and OnProcessStatusUpdate shows progress
    ''' text.
    ''' </summary>
    Private WithEvents Updater As ProcessStatusUpdater = New ProcessStatusUpdater(False)

    ''' <summary>
    ''' Backs OperationMode only. The edit-mode checks in this class read ConnectInfo.OperationMode,
    ''' not this field.
    ''' </summary>
    Private ModeSelected As Integer
    ''' <summary>
    ''' Target of AddNewRowToGrid, set through HideGrid. If it is still Nothing when rows are added,
    ''' the resulting exception is caught and logged.
    ''' </summary>
    Private GridTobeFilled As DataGridView
    ''' <summary>
    ''' May be Nothing. Load and the user-name handler test for that before reading the mode.
    ''' MakeEditSelection runs only when Load finds it set.
    ''' </summary>
    Private objCommonData As ForestConnectSelInfo
    ''' <summary>
    ''' Passed as the first argument to GetADDomainListUsingContext when connecting through
    ''' cmkOK_Click.
    ''' </summary>
    Private m_Cleanup As Boolean = False

    Public Property Cleanup() As Boolean
        Get
            Return m_Cleanup
        End Get
        Set(ByVal Value As Boolean)
            m_Cleanup = Value
        End Set
    End Property

    Public Property ConnectInfo() As ForestConnectSelInfo
        Get
            Return objCommonData
        End Get
        Set(ByVal Value As ForestConnectSelInfo)
            objCommonData = Value
        End Set
    End Property

    Public Property OperationMode() As Integer
        Get
            Return ModeSelected
        End Get
        Set(ByVal Value As Integer)
            ModeSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the hide grid.
    ''' </summary>
    ''' <value>The hide grid.</value>
    Public Property HideGrid() As DataGridView
        Get
            Return GridTobeFilled
        End Get
        Set(ByVal Value As DataGridView)
            GridTobeFilled = Value
        End Set
    End Property

    ''' <summary>
    ''' Load, the user-name handler, MakeEditSelection, LoadEditPassword and ConnectToDCWithUpdater
    ''' test edit mode with this enum.
    ''' </summary>
    Public Enum Mode
        Create
        Edit
    End Enum

    ''' <summary>
    ''' Order matters: profiles are listed first, then the credential controls' state is set, then
    ''' the edit values, so the edit values win over the defaults.
    ''' </summary>
    Private Sub frmForestEnumeration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lblDescription.Text = DESCRIPTION
        Call LoadExistingProfiles()
        ' Calls the check box handler directly so the credential controls' enabled state matches
        ' the check box before the user changes it.
        Call chkConnectas_CheckedChanged(sender, New System.EventArgs())
        ' Store defaults to checked. MakeEditSelection, which runs after this, replaces it with
        ' the stored StoreApplet value when the edited connection used explicit credentials.
        chkStoreApplet.Checked = True
        If Not ConnectInfo Is Nothing Then
            If ConnectInfo.OperationMode = frmForestEnumeration.Mode.Edit Then
                Call MakeEditSelection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the existing profiles.
    ''' </summary>
    Public Sub LoadExistingProfiles()
        ' Builds the user list from saved profiles and always ends with the current Windows user
        ' present once and selected. Example: with saved profiles DOMAIN\a and the current user
        ' DOMAIN\b, the items become DOMAIN\a, DOMAIN\b, and index 1 is selected.
        Dim lstProfiles As New List(Of String)
        Dim nCounter As Integer = 0
        Try
            cboUserName.Items.Clear()
            lstProfiles = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(lstProfiles.ToArray())
            If cboUserName.Items.Count > 0 Then
                ' FindStringExact matches the whole item text, ignoring case, and returns -1 when
                ' there is no match; the current user is added only in that case.
                nCounter = cboUserName.FindStringExact(My.User.Name)
                If nCounter = -1 Then
                    cboUserName.Items.Add(My.User.Name)
                End If
            Else
                cboUserName.Items.Add(My.User.Name)
            End If
            If cboUserName.Items.Count > 0 Then
                Dim nIndex As Integer = 0
                nIndex = cboUserName.FindStringExact(My.User.Name)
                ' Setting SelectedIndex raises cboUserName_SelectedIndexChanged, which fills the
                ' password from the matching saved profile.
                cboUserName.SelectedIndex = nIndex
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the domains.
    ''' </summary>
    ''' <param name="objCombo"></param>
    Public Sub LoadDomains(ByRef objCombo As ComboBox)
        ' Lists the children of the WinNT: provider root, meaning the domains and workgroups
        ' visible on the network. Index 0 holds a prompt entry, so callers must treat selection 0
        ' as "no domain".
        Dim objDomain As DirectoryEntry = Nothing
        Try
            objCombo.Items.Clear()
            objCombo.Items.Add("------SELECT A DOMAIN------")
            objDomain = New DirectoryEntry("WinNT:")
            For Each oDomain As DirectoryEntry In objDomain.Children
                If Not String.IsNullOrEmpty(oDomain.Name.ToString()) Then
                    objCombo.Items.Add(oDomain.Name)
                End If
                ' Each child entry is disposed as soon as its name has been read. The root entry
                ' is disposed in Finally, even when the enumeration fails.
                oDomain.Dispose()
            Next oDomain
            If (objCombo.Items.Count > 0) Then
                objCombo.SelectedIndex = 0
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomains")
        Finally
            If Not objDomain Is Nothing Then
                objDomain.Dispose()
            End If
            objDomain = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Loads the domain controllers.
    ''' </summary>
    ''' <param name="objCombo"></param>
    Public Sub LoadDomainControllers(ByRef objCombo As ComboBox, ByVal Dclist As List(Of String))
        ' Same prompt-at-index-0 pattern as LoadDomains. Blank names in Dclist are skipped.
        ' Example: {"", "DC1"} gives the prompt plus DC1, with the prompt selected.
        Try
            objCombo.Items.Clear()
            objCombo.Items.Add("---SELECT A DOMAIN CONTROLLER---")
            For Each oDcname As String In Dclist
                If Not String.IsNullOrEmpty(oDcname) Then
                    objCombo.Items.Add(oDcname)
                End If
            Next oDcname
            If (objCombo.Items.Count > 0) Then
                objCombo.SelectedIndex = 0
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomainControllers")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' chkConnectas_s the checked changed.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub chkConnectas_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkConnectas.CheckedChanged
        ' When the current logon is used, the user name, password and store controls are disabled
        ' because their values are ignored. Unchecking the box enables them again.
        Try
            Me.cboUserName.Enabled = IIf(chkConnectas.Checked = True, False, True)
            Me.txtPassword.Enabled = IIf(chkConnectas.Checked = True, False, True)
            Me.chkStoreApplet.Enabled = IIf(chkConnectas.Checked = True, False, True)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkConnectas_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Connects to the forest with the entered details.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub cmkOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Connects directly through Forest.GetForest. If the server is unreachable or the
        ' credentials are rejected, the exception is caught and logged and the dialog stays open.
        Dim bConnect As Boolean
        Dim bCurrent As Boolean = False
        Dim sUserName As String = String.Empty
        Dim bStoreApp As Boolean = False
        Dim sPassword As String = String.Empty
        Dim FinalCtx As DirectoryContext
        Dim frst As Forest

        Try
            If (ValidateConnectionDetails()) Then
                Dim strDomain As String = String.Empty
                strDomain = Me.txtDomainName.Text()
                If (Me.chkConnectas.Checked) Then
                    bCurrent = True
                    sUserName = My.User.Name
                Else
                    bCurrent = False
                    sUserName = cboUserName.Text.Trim().ToString
                End If
                If (Me.chkStoreApplet.Checked()) Then
                    bStoreApp = True
                Else
                    bStoreApp = False
                End If
                If (bCurrent) Then
                    sPassword = System.Net.CredentialCache.DefaultNetworkCredentials.Password
                Else
                    sPassword = Me.txtPassword.Text.Trim()
                End If
                ' With the current logon the context carries no explicit user or password, so the
                ' process identity is used. Otherwise the typed credentials are attached to the DC
                ' context.
                If (bCurrent) Then
                    FinalCtx = New DirectoryContext(DirectoryContextType.DirectoryServer, strDomain)
                Else
                    FinalCtx = New DirectoryContext(DirectoryContextType.DirectoryServer, strDomain, sUserName, sPassword)
                End If

                'Forest information can be retrieved from here
                frst = Forest.GetForest(FinalCtx)
                ADConnectionManager.GetADDomainListUsingContext(m_Cleanup, False, strDomain, sUserName, sPassword)

                ' A profile is written when storing is requested. It is also written when one
                ' already exists for this user, so its saved password is replaced by the one just
                ' used.
                If bStoreApp Then
                    ProfileManagment.AddProfile(sUserName, sPassword)
                Else
                    If ProfileManagment.IsProfileExists(sUserName) Then
                        ProfileManagment.AddProfile(sUserName, sPassword)
                    End If
                End If
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmkOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the cmdCancel control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The password is cleared first so that the previous user's password never stays next to a
    ''' different name. A saved profile's password is preferred. In edit mode the code falls back to
    ''' the temporary forest table row found by ConnectInfo.DCName, reading its column 2.
    ''' </summary>
    Private Sub cboUserName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboUserName.SelectedIndexChanged
        Dim dr As DataRow
        Try
            If Me.cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not String.IsNullOrEmpty(Me.cboUserName.Text.ToString()) Then
                    If ProfileManagment.IsProfileExists(Me.cboUserName.Text.ToString()) Then
                        Me.txtPassword.Text = ProfileManagment.GetPasswordForProfile(Me.cboUserName.Text.ToString())
                    Else
                        If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                            dr = Nothing
                            If Not ConnectInfo Is Nothing Then
                                If ConnectInfo.OperationMode = frmForestEnumeration.Mode.Edit Then
                                    ' Rows.Find searches by the table's primary key, so this
                                    ' lookup depends on that table being keyed by DC name.
                                    dr = ADConnectionManager.ForestTempProfileTable.Rows.Find(ConnectInfo.DCName)
                                End If
                            End If
                            If Not dr Is Nothing Then
                                Me.txtPassword.Text = dr(2).ToString()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Validates the connection details.
    ''' </summary>
    ''' <returns></returns>
    Private Function ValidateConnectionDetails() As Boolean
        ' Returns False with a tooltip when the DC name is blank or only spaces. Otherwise the
        ' result is whatever ValidateContextDetails returns.
        Dim bValidate As Boolean = False
        Try
            If String.IsNullOrEmpty(txtDomainName.Text.Trim.ToString()) Then
                ShowTip(StatusTip, "Enter a GC Server name.", txtDomainName, "NTFS Security Auditor", ToolTipIcon.Info)
                ShowTip(StatusTip, "Enter a GC Server name.", txtDomainName, "NTFS Security Auditor", ToolTipIcon.Info)
                Return False
            Else
                bValidate = True
            End If
            If (ValidateContextDetails()) Then
                bValidate = True
            Else
                bValidate = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
        Return bValidate
    End Function

    ''' <summary>
    ''' Validates the context details.
    ''' </summary>
    ''' <returns></returns>
    Public Function ValidateContextDetails() As Boolean
        Dim bValidate As Boolean = False
        Try
            If Not chkConnectas.Checked Then
                If String.IsNullOrEmpty(cboUserName.Text.Trim.ToString()) Then
                    ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                    ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                    Return False
                Else
                    If (IsValidAccountName(cboUserName.Text.Trim.ToString())) Then
                        bValidate = True
                        If String.IsNullOrEmpty(txtPassword.Text.Trim.ToString()) Then
                            ShowTip(StatusTip, "Password field cannot be empty.", txtPassword, "NTFS Security Auditor", ToolTipIcon.Info)
                            ShowTip(StatusTip, "Password field cannot be empty.", txtPassword, "NTFS Security Auditor", ToolTipIcon.Info)
                            Return False
                        Else
                            bValidate = True
                        End If
                    Else
                        bValidate = False
                        ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                        ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                        Return False
                    End If
                End If
            Else
                bValidate = True
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try
        Return bValidate
    End Function

    ''' <summary>
    ''' Creates the settings file only when it is absent, by writing an empty DataSet named
    ''' CONNECTIONPROFILE. An existing file is left untouched. Returns True in both cases and False
    ''' only when the write throws.
    ''' </summary>
    Private Function CheckandCreateForestConnectionSettings(ByVal strConnectFile As String, ByVal sDCName As String, ByVal nPort As Integer, ByVal bConnectas As Boolean, ByVal sUserNameText As String, ByVal bStore As Boolean, ByVal sStatus As String) As Boolean
        Dim dsSettings As New DataSet("CONNECTIONPROFILE")
        Dim bRetvalue As Boolean = False
        Try
            If Not System.IO.File.Exists(strConnectFile) Then
                dsSettings.WriteXml(strConnectFile)
                bRetvalue = True
            Else
                bRetvalue = True
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateForestConnectionSettings")
        Finally
            dsSettings = Nothing
        End Try
        Return bRetvalue
    End Function

    ''' <summary>
    ''' Assumes ConnectInfo is set, as Load checks before calling. The DC name is made read-only so
    ''' an edit cannot retarget the entry to another server.
    ''' </summary>
    Public Sub MakeEditSelection()
        Dim bReturn As Boolean = False
        Try
            If (Me.ConnectInfo.OperationMode = Mode.Edit) Then
                txtDomainName.Text = Me.ConnectInfo.DCName
                txtDomainName.ReadOnly = True
                If (bReturn) Then
                    InvalidateEditSelection(True)
                Else
                    InvalidateEditSelection(False)
                End If
                ' Credentials are restored only when the stored connection used explicit ones.
                ' Unchecking chkConnectas fires its handler, which enables the controls before
                ' their values are filled in.
                If Not Me.ConnectInfo.Connect Then
                    chkConnectas.Checked = False
                    cboUserName.Text = Me.ConnectInfo.UserName
                    chkStoreApplet.Checked = Me.ConnectInfo.StoreApplet
                    ' Runs after cboUserName.Text is set, so the password lookup uses the stored
                    ' user name.
                    Call LoadEditPassword()
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEditSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the new row to grid.
    ''' </summary>
    ''' <param name="DomainName">Name of the domain.</param>
    ''' <param name="UserName">Name of the user.</param>
    ''' <param name="Password">The password.</param>
    Public Sub AddNewRowToGrid(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        ' Grid columns 0 to 2 receive domain, user and password, so the grid needs at least three
        ' columns.
        Dim nIndex As Integer = 0
        Try
            nIndex = GridTobeFilled.Rows.Count
            ' Rows.Add returns the index of the row it creates, and the cells below are written
            ' through that index.
            nIndex = GridTobeFilled.Rows.Add()
            GridTobeFilled.Rows(nIndex).Cells(0).Value = DomainName
            GridTobeFilled.Rows(nIndex).Cells(1).Value = UserName
            GridTobeFilled.Rows(nIndex).Cells(2).Value = Password
            GridTobeFilled.Update()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNewRowToGrid")
        End Try
    End Sub

    ''' <summary>
    ''' Connects to DC with updater.
    ''' </summary>
    Public Sub ConnectToDCWithUpdater()
        ' Runs inside the updater's ProcessStart, with each stage reported through
        ' OnProcessStatusUpdate. Nothing is saved unless MakeForestBinding succeeds, and the
        ' dialog closes only when the final save succeeds.
        Dim sd As String = String.Empty
        Dim nPort As Integer = 0
        Dim bCurrent As Boolean = False
        Dim sUsername As String = String.Empty
        Dim bStoreApp As Boolean = False
        Dim sStatus As String = String.Empty
        Dim bConnect As Boolean = False
        Dim sPassword As String = String.Empty
        Dim bstorenewpassword As Boolean
        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating...")
            If Me.chkConnectas.Checked Then
                bCurrent = True
                sUsername = My.User.Name
            Else
                bCurrent = False
                sUsername = cboUserName.Text.Trim.ToString()
            End If
            If Me.chkStoreApplet.Checked Then
                bStoreApp = True
            Else
                bStoreApp = False
            End If
            ' The status stays "Not Connected" unless the binding below succeeds, and it is stored
            ' as part of the saved connection.
            sStatus = "Not Connected"
            If bCurrent Then
                sPassword = System.Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                ' Unlike cmkOK_Click, the password is not trimmed here, so any surrounding spaces
                ' are sent as typed.
                sPassword = Me.txtPassword.Text
            End If
            sd = Me.txtDomainName.Text
            Updater.OnProcessStatusUpdate("Contacting global catalog server:" & Space(1) & sd)
            ' The bCurrent flag and the UI of the updater go to the binding call together with the
            ' DC name and credentials.
            If ADConnectionManager.MakeForestBinding(sd, sUsername, sPassword, bCurrent, Updater.UpdaterUI) Then
                sStatus = "Connected"
                ' A profile is written when storing is requested, or when one already exists for
                ' this user so its password is refreshed, unless the current logon is used. The
                ' temporary entry for this DC is then removed.
                If bStoreApp Then
                    If Not bCurrent Then ProfileManagment.AddProfile(sUsername, sPassword)
                    ADConnectionManager.RemoveEntryFromForestTempTable(sd)
                Else
                    If ProfileManagment.IsProfileExists(sUsername) Then
                        If Not bCurrent Then ProfileManagment.AddProfile(sUsername, sPassword)
                        ADConnectionManager.RemoveEntryFromForestTempTable(sd)
                    End If
                End If
                Updater.OnProcessStatusUpdate("Saving connection details....")
                ' Ensures ForestConnectionDetails.xml exists in the Settings folder before the
                ' connection row is saved.
                If CheckandCreateForestConnectionSettings(System.IO.Path.Combine(CurrentPath("Settings", True), "ForestConnectionDetails.xml"), sd, nPort, bCurrent, sUsername, bStoreApp, sStatus) Then
                    ' True only in edit mode. It tells SaveInForestConnectionTable that it is
                    ' updating an existing entry's password.
                    bstorenewpassword = False
                    If Not Me.ConnectInfo Is Nothing Then
                        If Me.ConnectInfo.OperationMode = Mode.Edit Then
                            bstorenewpassword = True
                        End If
                    End If
                    If ADConnectionManager.SaveInForestConnectionTable(Updater.UpdaterUI, sd, nPort, bCurrent, sUsername, bStoreApp, sStatus, sPassword, bstorenewpassword) Then
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToDCWithUpdater")
        End Try
    End Sub

    ''' <summary>
    ''' Starts the processING FROM UPDATER CONTROL.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="Pelvera.Office.Application.UI.ProcessStartEventArgs"/> instance containing the event data.</param>
    Private Sub Updater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles Updater.ProcessStart
        ' Dispatches on the process name given to StartProcess. Only "MakeConnection" is handled.
        ' A marquee bar is shown because the connection time is unknown.
        Dim sProcessName As String
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        sProcessName = e.ProcessName
        Select Case sProcessName
            Case "MakeConnection"
                ConnectToDCWithUpdater()
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same lookup as the user-name handler but reads the profile through SelectedItem. It
    ''' reads ConnectInfo without a Nothing check, relying on its caller MakeEditSelection.
    ''' </summary>
    Public Sub LoadEditPassword()
        Dim dr As DataRow
        Try
            If Me.cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not String.IsNullOrEmpty(Me.cboUserName.Text.ToString()) Then
                    If ProfileManagment.IsProfileExists(Me.cboUserName.Text.ToString()) Then
                        Me.txtPassword.Text = ProfileManagment.GetPasswordForProfile(Me.cboUserName.SelectedItem.ToString)
                    Else
                        If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                            dr = Nothing
                            If ConnectInfo.OperationMode = Mode.Edit Then
                                dr = ADConnectionManager.ForestTempProfileTable.Rows.Find(ConnectInfo.DCName)
                            End If
                            If Not dr Is Nothing Then
                                Me.txtPassword.Text = dr(2).ToString()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEditPassword")
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables only the domain name label; the text box is governed separately through
    ''' ReadOnly.
    ''' </summary>
    Public Sub InvalidateEditSelection(ByVal isEnabled As Boolean)
        Try
            lblDomainName.Enabled = isEnabled
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditSelection")
        End Try
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox2.Click
        ' Opens the profile settings help topic through hh.exe from the help file in the
        ' application's startup folder.
        System.Diagnostics.Process.Start("hh.exe", System.Windows.Forms.Application.StartupPath & "\NTFS Security Auditor.chm::/HowdoI/Profile Manager/Profile_Manager_Settings.htm")
    End Sub

    ''' <summary>
    ''' Validation runs before the updater starts. On failure a tooltip is already showing and the
    ''' dialog stays open. The name "MakeConnection" must match the Case in Updater_ProcessStart.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If ValidateConnectionDetails() Then
            Updater.StartProcess(Nothing, "MakeConnection", Nothing)
        Else
            Exit Sub
        End If
    End Sub

End Class
