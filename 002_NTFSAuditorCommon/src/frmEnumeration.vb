' Implements a domain connection dialog: the user enters a domain name, then either keeps the
' current login or picks a saved profile user name and password. Load fills the profile list,
' applies the credential checkbox state and, for an edit, pre-fills the fields from ConnectInfo.
' OK validates the input, then asks Updater to start a process named "MakeConnection". The
' ProcessStart event hands that name to ConnectToServerWithUpdater, which binds to the domain,
' saves the profile, makes sure the settings file exists and records the connection before closing
' with OK. ConnectInfo, the shared TempProfileTable and the user name combo are the state these
' steps read and change.
Imports System.Data
Imports System.IO
Imports Pelvera.Office.Application.UI
Public Class frmEnumeration

#Region " DECLARATIONS "
    Public Const DESCRIPTION As String = "Specify a Domain name to retrieve computers present in domain. Clear the 'Log on using current user' checkbox to specify alternate credentials for connecting to the domain."
    Public Const HEADER As String = " The Directory Server name will be used to retrieve servers present in domain. Select or enter domain name, user account to connect to the directory server."
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-frmEnumeration"
    ''' <summary>
    ''' Declared WithEvents so that Updater_ProcessStart is wired to its ProcessStart event. The
    ''' connection work starts only through that event.
    ''' </summary>
    Private WithEvents Updater As New ProcessStatusUpdater(False)

    Private mintMode As Integer
    Private mGrid As DataGridView
    ''' <summary>
    ''' Connection details passed in by the caller. Its OperationMode, not the form's own
    ''' OperationMode property, decides the edit behaviour in Load, the password lookups and the
    ''' save.
    ''' </summary>
    Private mSEL_INFO As ConnectionSelInfo
    Private mstrDomaintoProcess As String = String.Empty

   
#End Region

#Region " ENUMERATIONS "
    ''' <summary>
    ''' Create is 0 and Edit is 1. The code compares these values against ConnectInfo.OperationMode.
    ''' </summary>
    Public Enum Mode
        Create
        Edit
    End Enum
#End Region

#Region " PROPERTIES "
    Public Property DomainToProcess() As String      'mstrDomaintoProcess
        Get
            Return mstrDomaintoProcess
        End Get
        Set(ByVal Value As String)
            mstrDomaintoProcess = Value
        End Set
    End Property
    ''' <summary>
    ''' Property holds the connection details selected from the form
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ConnectInfo() As ConnectionSelInfo      'mSEL_INFO
        Get
            Return mSEL_INFO
        End Get
        Set(ByVal Value As ConnectionSelInfo)
            mSEL_INFO = Value
        End Set
    End Property
    ''' <summary>
    ''' Property holds whether the dialog would be opened in add mode or in edit mode.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property OperationMode() As Integer      'mintMode
        Get
            Return mintMode
        End Get
        Set(ByVal Value As Integer)
            mintMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Property holds the Hidden grid object which stores the connection information
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HideGrid() As DataGridView      'mGrid
        Get
            ' AddNewRowToGrid writes into this grid, so it must be set before that method is
            ' called.
            Return mGrid
        End Get
        Set(ByVal Value As DataGridView)
            mGrid = Value
        End Set
    End Property

#End Region

#Region " FORM OBJECTS INITIALIZATIONS "
    ''' <summary>
    ''' Event handlers invoked when the dialog is loaded
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmEnumeration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The order matters here. The profiles are loaded before anything selects a user name. The
        ' checkbox handler is called directly so the credential controls match the checkbox state
        ' from the start. MakeEditSelection runs last so that edit values override these defaults.
        lblDescription.Text = DESCRIPTION
        Call LoadExistingProfiles(cboUserName) 'Load profiles for selection
        chkConnectas_CheckedChanged(sender, New EventArgs)
        ' Setting this to True means the session-only warning in chkStoreApplet_CheckedChanged is
        ' not shown while the dialog opens.
        chkStoreApplet.Checked = True
        ' ConnectInfo may be Nothing in create use. It is checked before its OperationMode is
        ' read.
        If Not (ConnectInfo Is Nothing) Then
            If ConnectInfo.OperationMode = Mode.Edit Then
                MakeEditSelection()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Function loads the domains present in the network
    ''' </summary>
    ''' <param name="objCombo"></param>
    ''' <remarks></remarks>
    Public Sub LoadDomains(ByRef objCombo As ComboBox)
        Dim objUserEntry As DirectoryEntry
        Try
            objCombo.Items.Clear() 'Clears the combo collection
            ' The placeholder takes index 0, so the SelectedIndex of 0 below selects the
            ' placeholder and not a real domain.
            objCombo.Items.Add("------SELECT A DOMAIN------")
            GetDomainsComboAD(objCombo, True, False, "", False)
            If objCombo.Items.Count > 0 Then objCombo.SelectedIndex = 0
        Catch ex As Exception
            ' Inside a Catch block the VB Err object holds the caught exception's number and
            ' description, which are what get logged. Every method in this form reports failures
            ' this way and does not rethrow.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomains")
        Finally
            objUserEntry = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Method loads all the domain controllers in the current domain
    ''' </summary>
    ''' <param name="objCombo"></param>
    ''' <param name="Dclist"></param>
    ''' <remarks></remarks>
    Public Sub LoadDomainControllers(ByRef objCombo As ComboBox, ByVal Dclist As List(Of String))
        Dim StrDc As String
        Try
            objCombo.Items.Clear() 'Clears the combo collection
            objCombo.Items.Add("------SELECT A DOMAIN CONTROLLER------")
            For Each StrDc In Dclist
                ' Null and empty entries are skipped. For example, the list {"DC1", "", Nothing}
                ' gives two combo items: the placeholder and DC1. If Dclist itself is Nothing, the
                ' loop throws, and the error is logged with only the placeholder left in the
                ' combo.
                If Not String.IsNullOrEmpty(StrDc) Then objCombo.Items.Add(StrDc)
            Next
            If objCombo.Items.Count > 0 Then objCombo.SelectedIndex = 0
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomainControllers")
        Finally

        End Try
    End Sub
#End Region

#Region " CONTROL EVENTS "
    ''' <summary>
    ''' Event handler executes when the user clicks the refresh button
    ''' </summary>
    ''' <param name="sender">Object invoking the function</param>
    ''' <param name="e">Arguments passed to the function</param>
    ''' <remarks> </remarks>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRefresh_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Event handler executes when the user changes the seleciton to Domain name or the Domain Controller
    ''' </summary>
    ''' <param name="sender">The object invoking the function</param>
    ''' <param name="e">Arguments passed to the function</param>
    ''' <remarks> </remarks>
    Private Sub OptDomainName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OptDomainName_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Event handler executes when the user clicks the checkbox
    ''' </summary>
    ''' <param name="sender"> The object invoking the function</param>
    ''' <param name="e">Arguments passed to the function</param>
    ''' <remarks></remarks>
    Private Sub chkConnectas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkConnectas.CheckedChanged
        Try
            ' Each of the three controls is disabled when the current login is used and enabled
            ' when alternate credentials are wanted. For example, checking the box sets Enabled to
            ' False on the user combo, the password box and the store checkbox. IIf returns
            ' Object, which is converted to Boolean on assignment.
            cboUserName.Enabled = IIf(chkConnectas.Checked = True, False, True)
            txtPassword.Enabled = IIf(chkConnectas.Checked = True, False, True)
            chkStoreApplet.Enabled = IIf(chkConnectas.Checked = True, False, True)
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkConnectas_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Event handler executes when the user clicks the Ok Button
    ''' </summary>
    ''' <param name="sender"> The object invoking the function</param>
    ''' <param name="e">  Arguments passed to the function </param>
    ''' <remarks> </remarks>
    Private Sub cmkOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' The process starts only after validation passes. When validation fails, the dialog
            ' stays open with a tip shown next to the field at fault.
            If ValidateConnectionDetails() = True Then
                Updater.StartProcess(Nothing, "MakeConnection", Nothing)
            End If
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmkOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Event handler executes when the user clicks the Cancel Button
    ''' </summary>
    ''' <param name="sender">The object invoking the function</param>
    ''' <param name="e">Arguments passed to the function</param>
    ''' <remarks></remarks>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Function changes the password depending on the profile selected
    ''' </summary>
    ''' <param name="sender"> The object invoking the function</param>
    ''' <param name="e"> Arguments passed to the function</param>
    ''' <remarks></remarks>
    Private Sub cboUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUserName.SelectedIndexChanged
        Dim LocalRow As DataRow
        Try
            Dim prfName As String
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not [String].IsNullOrEmpty(cboUserName.Text.ToString) Then
                    prfName = cboUserName.Text.ToString()
                    If IsProfileExists(prfName) = True Then
                        ' The lookup order is a saved profile for this user name first, then the
                        ' temporary table.
                        txtPassword.Text = GetPasswordForProfile(cboUserName.Text.ToString())
                    Else
                        If TempProfileTable.Rows.Count > 0 Then
                            LocalRow = Nothing
                            If (Not (ConnectInfo Is Nothing)) AndAlso ConnectInfo.OperationMode = Mode.Edit Then
                                ' Rows.Find searches the table's primary key, here matched against
                                ' a domain name. In Edit mode the domain comes from ConnectInfo,
                                ' otherwise from the text box.
                                LocalRow = TempProfileTable.Rows.Find(ConnectInfo.DomainName)
                            Else
                                LocalRow = TempProfileTable.Rows.Find(txtDomainName.Text.Trim())
                            End If
                            If Not (LocalRow Is Nothing) Then
                                ' Column index 2 of the temporary table row is taken as the
                                ' password. If no row matches, the password box stays cleared.
                                txtPassword.Text = LocalRow(2).ToString()
                            End If
                        End If
                    End If
                End If
            End If
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")

        End Try
    End Sub
#End Region

#Region " VALIDATION FUNCTIONS "
    ''' <summary>
    ''' Function validates the details entered by the user.
    ''' </summary>
    ''' <returns> Returns the flag whether the details provided by the user can be used for making a connection</returns>
    ''' <remarks></remarks>
    Private Function ValidateConnectionDetails() As Boolean
        Dim MakeConnection As Boolean = False
        Try
            ' The domain name is trimmed before the empty check, so "   " counts as empty and
            ' stops the connection.
            If [String].IsNullOrEmpty(txtDomainName.Text.Trim().ToString()) Then
                ShowTip(StatusTip, "Enter a domain name.", txtDomainName, "NTFS Security Auditor", ToolTipIcon.Info)
                ShowTip(StatusTip, "Enter a domain name.", txtDomainName, "NTFS Security Auditor", ToolTipIcon.Info)
                MakeConnection = False
                Exit Function
            Else
                MakeConnection = True
            End If
            ' The credential check runs only when a domain name is present. Its result replaces
            ' the True set above.
            If ValidateContextDetails() = True Then
                MakeConnection = True
            Else
                MakeConnection = False
            End If
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
        Return MakeConnection
    End Function
    ''' <summary>
    ''' Function validates the Uername and password details provided by the user
    ''' </summary>
    ''' <returns> Returns the flag whether the details provided by the user can be used for making a connection</returns>
    ''' <remarks ></remarks>
    Public Function ValidateContextDetails() As Boolean
        Dim MakeConnection As Boolean = False
        Try
            ' With the current-login box checked, no user name or password is needed and the
            ' result is True.
            If chkConnectas.Checked = False Then
                If [String].IsNullOrEmpty(cboUserName.Text.Trim().ToString()) Then
                    ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                    ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                    MakeConnection = False
                    Exit Function
                Else
                    ' An empty or invalid user name both return False with the same tip. The
                    ' password is checked only after the user name passes IsValidAccountName.
                    If IsValidAccountName(cboUserName.Text.Trim().ToString()) Then
                        MakeConnection = True
                        ' The check uses the trimmed password, so a password of only spaces is
                        ' rejected. The connection itself uses the untrimmed text.
                        If [String].IsNullOrEmpty(txtPassword.Text.Trim().ToString()) Then
                            ShowTip(StatusTip, "Password field cannot be empty.", txtPassword, "NTFS Security Auditor", ToolTipIcon.Info)
                            ShowTip(StatusTip, "Password field cannot be empty.", txtPassword, "NTFS Security Auditor", ToolTipIcon.Info)
                            MakeConnection = False
                            Exit Function
                        Else
                            MakeConnection = True
                        End If
                    Else
                        MakeConnection = False
                        ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                        ShowTip(StatusTip, "Enter a valid user name in domain\username format.", cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                        Exit Function
                    End If
                End If
            Else
                MakeConnection = True
            End If
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try
        Return MakeConnection
    End Function

#End Region

#Region " PRIVATE METHODS "
    ''' <summary>
    ''' Method invoked when the user selects a particular profile from the existing collections.
    ''' </summary>
    ''' <param name="strSourceFilename"></param>
    ''' <param name="strDomainName"></param>
    ''' <param name="intSearchDepth"></param>
    ''' <param name="blnStoreApplet"></param>
    ''' <param name="strUserName"></param>
    ''' <param name="blnConnect"></param>
    ''' <param name="strConnectionStatus"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckandCreateConnectionSettings(ByVal strSourceFilename As String, ByVal strDomainName As String, ByVal intSearchDepth As Integer, ByVal blnStoreApplet As Boolean, ByVal strUserName As String, ByVal blnConnect As Boolean, ByVal strConnectionStatus As String) As Boolean
        ' The DataSet is named CONNECTIONPROFILE, so a file created here holds an empty document
        ' with that root element.
        Dim XMLDataSet As New DataSet("CONNECTIONPROFILE")
        Dim blnAppended As Boolean = False
        Try
            ' The file is written only when it is missing, so an existing settings file is never
            ' overwritten. Both branches return True. False comes back only when WriteXml throws,
            ' for example on an unwritable folder.
            If System.IO.File.Exists(strSourceFilename) = False Then
                XMLDataSet.WriteXml(strSourceFilename)
                blnAppended = True
            Else
                blnAppended = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateConnectionSettings")
        Finally
            XMLDataSet = Nothing
        End Try
        Return blnAppended
    End Function
    ''' <summary>
    ''' Method invoked to make the sub controls editable
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MakeEditSelection()
        Dim blnUseDetailsfromEntityPicker As Boolean = False
        Try
            ' The caller must set ConnectInfo before calling. Form Load calls this method only
            ' after checking ConnectInfo for Nothing.
            If ConnectInfo.OperationMode = Mode.Edit Then
                cmdDetectandSelect.Enabled = False
                If ConnectInfo.SelectDomain = True Then
                Else
                    ' When the connection is not a domain selection, the stored domain name is
                    ' shown read-only, so the edited entry keeps the same domain.
                    txtDomainName.Text = ConnectInfo.DomainName
                    txtDomainName.ReadOnly = True
                End If
                ' The local flag starts False and nothing changes it, so this branch always calls
                ' InvalidateEditSelection(False) and disables the domain label.
                If blnUseDetailsfromEntityPicker = True Then
                    InvalidateEditSelection(True)
                Else
                    InvalidateEditSelection(False)
                End If
                If ConnectInfo.Connect = False Then
                    ' Unchecking this fires chkConnectas_CheckedChanged, which enables the
                    ' credential controls before they are filled in.
                    chkConnectas.Checked = False
                    cboUserName.Text = ConnectInfo.UserName
                    chkStoreApplet.Checked = ConnectInfo.StoreApplet
                    ' LoadEditPassword reads cboUserName.Text, so the user name must be set before
                    ' this call.
                    Call LoadEditPassword()
                End If
            End If
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEditSelection")
        End Try
    End Sub
    ''' <summary>
    ''' Method invoked to add entries to the connection table
    ''' </summary>
    ''' <param name="DomainName"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <remarks></remarks>
    Public Sub AddNewRowToGrid(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        Dim intResetIndex As Integer = 0
        Try
            ' Rows.Add returns the index of the new row. That index is then used to fill cells 0,
            ' 1 and 2 with domain, user and password.
            intResetIndex = mGrid.Rows.Add()
            mGrid.Rows(intResetIndex).Cells(0).Value = DomainName
            mGrid.Rows(intResetIndex).Cells(1).Value = UserName
            mGrid.Rows(intResetIndex).Cells(2).Value = Password
            mGrid.Update()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNewRowToGrid")
        End Try
    End Sub

#End Region

    Private Sub cboDomainList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboDomainList_SelectedIndexChanged")
        End Try

    End Sub
#Region " THREADING FUNCTION "
    Public Sub ConnectToServerWithUpdater()
        Dim strServerName As String = String.Empty
        Dim SearchDepth As Integer = 0
        Dim useCurrentCredentials As Boolean = False
        Dim strUserName As String = String.Empty
        Dim storeApplet As Boolean = False
        Dim connStatus As String = String.Empty
        Dim blnDefaultDC As Boolean = False
        Dim GUID As String = String.Empty
        Dim strPwd As String = String.Empty
        Dim FilePath As String = String.Empty
        Dim FileName As String = String.Empty
        Try
            ' The status text goes through Updater, which shows progress while this method runs.
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating...")
            '' Gather paramter's to make a connection
            strServerName = txtDomainName.Text.Trim()
            If chkConnectas.Checked = True Then
                useCurrentCredentials = True
                ' With current credentials the reported user is My.User.Name. The password comes
                ' from the default network credentials below.
                strUserName = My.User.Name
            Else
                useCurrentCredentials = False
                strUserName = cboUserName.Text.Trim().ToString()
            End If
            If chkStoreApplet.Checked = True Then
                storeApplet = True
            Else
                storeApplet = False
            End If
            connStatus = "Not Connected"
            If useCurrentCredentials = True Then
                strPwd = System.Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                ' Taken as entered, so leading and trailing spaces are kept.
                strPwd = txtPassword.Text
            End If
            Updater.OnProcessStatusUpdate("Contacting domain:" & Space(1) & strServerName)
            ' GUID is passed to MakeBinding and then on to SaveInConnectionTable. If the binding
            ' fails, nothing is saved and the dialog stays open.
            If MakeBinding(strServerName, strUserName, strPwd, useCurrentCredentials, Updater.UpdaterUI, GUID) Then
                connStatus = "Connected"
                ' A profile is written only when a password is known. With the store box checked,
                ' it is always written. With the box unchecked, it is written only to refresh a
                ' profile that already exists. In both cases the domain's temporary entry is
                ' removed once the password lives in a profile.
                If storeApplet = True And (Not [String].IsNullOrEmpty(strPwd)) Then
                    Call ProfileManagment.AddProfile(strUserName, strPwd)
                    Call ADConnectionManager.RemoveEntryFromTempTable(strServerName)
                Else
                    If Not [String].IsNullOrEmpty(strPwd) Then
                        If IsProfileExists(strUserName) = True Then
                            Call ProfileManagment.AddProfile(strUserName, strPwd)
                            Call ADConnectionManager.RemoveEntryFromTempTable(strServerName)
                        End If
                    End If
                End If

                Updater.OnProcessStatusUpdate("Saving connection details....")
                ' The settings file is ConnectionDetails.xml in the folder returned by CurrentPath
                ' for "Settings". It is created empty if missing, before the connection is saved.
                FilePath = System.IO.Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml")
                If CheckandCreateConnectionSettings(FilePath, strServerName, SearchDepth, useCurrentCredentials, strUserName, storeApplet, connStatus) = True Then
                    Dim blnUpdateFlag As Boolean = False
                    ' The flag is True only for an edit, so SaveInConnectionTable is told whether
                    ' this call updates an existing entry.
                    If (ConnectInfo Is Nothing) = False AndAlso ConnectInfo.OperationMode = Mode.Edit Then
                        blnUpdateFlag = True
                    End If
                    ''Add new row 
                    If ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, strServerName, GUID, SearchDepth, useCurrentCredentials, strUserName, storeApplet, connStatus, strPwd, blnUpdateFlag) = True Then
                        ' The dialog closes with OK only after the connection is saved. On any
                        ' earlier failure it stays open and the error is logged.
                        Me.DialogResult = DialogResult.OK
                        Me.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerWithUpdater")
        End Try
    End Sub
    ''' <summary>
    ''' Method fired when the updater starts a process
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Updater_ProcessStart(ByVal source As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles Updater.ProcessStart
        ' The marquee and progress bar are shown before the work starts, because the connection
        ' time is unknown.
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Dim strProName As String = e.ProcessName
        ' The process name sent by cmkOK_Click selects the work. An unknown name does nothing.
        Select Case strProName
            Case "MakeConnection"
                Call ConnectToServerWithUpdater()
            Case Else
        End Select
    End Sub

#End Region

#Region " EDIT FUNCTIONS "
    Public Sub LoadEditPassword()
        Dim MyDataRow As DataRow
        Try
            ' This repeats the password lookup of cboUserName_SelectedIndexChanged for a value set
            ' in code. It reads ConnectInfo without a Nothing check, so it relies on being called
            ' from MakeEditSelection.
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not [String].IsNullOrEmpty(cboUserName.Text.ToString) Then
                    Dim strProfileName As String
                    strProfileName = cboUserName.Text.ToString()
                    If IsProfileExists(strProfileName) = True Then
                        ' The profile password is fetched with the combo's selected item, while
                        ' the existence check above uses its text. If nothing is selected, the
                        ' resulting exception is logged and the password box stays cleared.
                        txtPassword.Text = GetPasswordForProfile(cboUserName.SelectedItem.ToString())
                    Else
                        If TempProfileTable.Rows.Count > 0 Then
                            MyDataRow = Nothing
                            If ConnectInfo.OperationMode = Mode.Edit Then
                                MyDataRow = TempProfileTable.Rows.Find(ConnectInfo.DomainName)
                            Else
                                MyDataRow = TempProfileTable.Rows.Find(txtDomainName.Text.Trim())
                            End If
                            If Not (MyDataRow Is Nothing) Then
                                txtPassword.Text = MyDataRow(2).ToString()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEditPassword")
        End Try
    End Sub
    Public Sub InvalidateEditSelection(ByVal isEnabled As Boolean)
        Try
            lblDomainName.Enabled = isEnabled
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditSelection")
        End Try
    End Sub

#End Region

    Private Sub HelpProvider1_HelpNamespaceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        ' This opens the compiled help page through hh.exe, using a path built from the
        ' application's startup folder and a topic path inside the .chm file.
        Process.Start("hh.exe", System.Windows.Forms.Application.StartupPath() & "\NTFS Security Auditor.chm::/HowdoI/Profile Manager/Profile_Manager_Settings.htm")

    End Sub

    Private Sub chkStoreApplet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStoreApplet.CheckedChanged
        Try
            If Not (ConnectInfo Is Nothing) Then
                ' The warning appears only outside Edit mode and only when the box is unchecked.
                ' Without a stored profile, the credentials are not kept after this session.
                If Not ConnectInfo.OperationMode = Mode.Edit Then
                    If chkStoreApplet.Checked = False Then
                        MessageBox.Show("Connection will be valid only for the current session.")
                    End If
                End If
            End If
           
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkStoreApplet_CheckedChanged")
        End Try
    End Sub

    Private Sub cmdDetectandSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetectandSelect.Click
        Dim enumRes As DialogResult
        Try
            If enumRes = DialogResult.OK Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdDetectandSelect_Click")
        End Try
    End Sub

    Private Sub chkDefaultDC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkDefaultDC_CheckedChanged")
        End Try
    End Sub


End Class
