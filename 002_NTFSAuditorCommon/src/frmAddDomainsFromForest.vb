' Lets a user name an Active Directory forest, choose the current logon or a stored or typed
' account, list the forest's domains in a checkable tree, and register the chosen domains with
' ADConnectionManager. The View Domains button validates the input and starts the Updater process
' "MakeConnection". Updater_ProcessStart routes that to ConnectToDCWithUpdater, which fills
' m_DomainList, and LoadCollectedDomains then shows that list in trvDomains. OK gathers the
' checked nodes into LoadedDomains and saves each one. If none are gathered, OK starts
' "AllDomains", which reconnects and saves every domain. ProfileManagment holds user and password
' pairs, and the user combo fills the password box from them. ConnectInfo must be set before the
' form loads for edit mode to prefill the fields.
Imports System.IO
Imports System.DirectoryServices.ActiveDirectory
Imports System.DirectoryServices
Imports Pelvera.Office.Application.UI


Public Class frmAddDomainsFromForest
    Public Const DESCRIPTION As String = "Specify a Forest Name. The Forest Name will be used to retrieve domains present in the forest. Clear the 'Log on using current user' checkbox to specify alternate credentials for connecting to the forest."
    Public Const MODULE_NAME As String = "NTFSAUDITOR-Main-frmAddDomainsFromForest"
    ''' <summary>
    ''' Declared WithEvents so that its ProcessStart event reaches Updater_ProcessStart.
    ''' StartProcess passes a process name that the handler switches on, and UpdaterUI is used as
    ''' the owner window for messages raised during the work.
    ''' </summary>
    Private WithEvents Updater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Tag given to every domain node in LoadCollectedDomains. AddSelecetedPermisisonstoList
    ''' collects only nodes whose Tag starts with this text.
    ''' </summary>
    Public Const DOM_ITEM As String = "DomItem"
    Public Const FOREST_ITEM As String = "ForestItem"
    ''' <summary>
    ''' Compared with ForestConnectSelInfo.OperationMode. Edit makes Load call MakeEditSelection and
    ''' lets the password lookups fall back to the temporary forest table.
    ''' </summary>
    Enum Mode
        Create = 0
        Edit = 1
    End Enum
    ''' <summary>
    ''' Set by trvDomains_KeyDown from IgnoreKeyboardInputForNodeSelection. When True, the next
    ''' NodeMouseClick only clears it and does nothing else, so one key-driven selection is not
    ''' handled twice.
    ''' </summary>
    Private mSelHandledByKey As Boolean
    ''' <summary>
    ''' Maps a domain name to its parent node text. CollectSelectedNodes fills it and cmdOK_Click
    ''' reads it. ContainsKey guards against adding a key twice, so each domain appears at most
    ''' once.
    ''' </summary>
    Private LoadedDomains As New Dictionary(Of String, String)
    ''' <summary>
    ''' Maps each domain name to its forest name. GetADDomainListUsingForestName produces it, and
    ''' LoadCollectedDomains and LoadAllCollectedDomains read it. If the connection fails it keeps
    ''' its previous contents.
    ''' </summary>
    Private m_DomainList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Overwritten by LoadCollectedDomains and LoadAllCollectedDomains with the forest value of the
    ''' last domain they visit. cmdOK_Click passes it as the forest for every selected domain.
    ''' </summary>
    Private m_currentForest As String = String.Empty
    Public Property CurrentForest() As String
        Get
            Return m_currentForest
        End Get
        Set(ByVal Value As String)
            m_currentForest = Value
        End Set
    End Property
    ''' <summary>
    ''' Read only by cmkOK_Click, which passes it as the first argument of
    ''' GetADDomainListUsingContextFromForest.
    ''' </summary>
    Private m_bCleanup As Boolean = False
    Public Property Cleanup() As Boolean
        Get
            Return m_bCleanup
        End Get
        Set(ByVal value As Boolean)
            m_bCleanup = value
        End Set
    End Property
    ''' <summary>
    ''' When Nothing, the dialog behaves as a create dialog. When set with OperationMode Edit, its
    ''' DCName, Connect, UserName and StoreApplet prefill the controls.
    ''' </summary>
    Private m_ForestConnectInfo As ForestConnectSelInfo
    Public Property ConnectInfo() As ForestConnectSelInfo
        Get
            Return m_ForestConnectInfo
        End Get
        Set(ByVal Value As ForestConnectSelInfo)
            m_ForestConnectInfo = Value
        End Set
    End Property
    ''' <summary>
    ''' Load and the password lookups decide edit mode from ConnectInfo.OperationMode, not from this
    ''' property.
    ''' </summary>
    Private m_OperationMode As Integer
    Public Property OperationMode() As Integer
        Get
            Return m_OperationMode
        End Get
        Set(ByVal Value As Integer)
            m_OperationMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Target of AddNewRowToGrid. It must be assigned and have at least three columns (domain,
    ''' user, password) before that method runs.
    ''' </summary>
    Private m_HideGrid As DataGridView
    Public Property HideGrid() As DataGridView
        Get
            Return m_HideGrid
        End Get
        Set(ByVal Value As DataGridView)
            m_HideGrid = Value
        End Set
    End Property
    ''' <summary>
    ''' The order matters. Profiles are loaded first so the current user is selected and its
    ''' password filled. The CheckedChanged handler is then called directly so the enabled state of
    ''' the credential controls matches the checkbox's starting value. Store is defaulted to
    ''' checked, and edit mode runs last so its saved StoreApplet and credentials override these
    ''' defaults.
    ''' </summary>
    Private Sub frmAddForest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblDescription.Text = DESCRIPTION
        LoadExistingProfiles()
        chkConnectas_CheckedChanged(sender, New EventArgs)
        chkStoreApplet.Checked = True
        If (Not (m_ForestConnectInfo Is Nothing) AndAlso m_ForestConnectInfo.OperationMode = Mode.Edit) Then
            MakeEditSelection()
        End If
    End Sub
    ''' <summary>
    ''' Fills the user combo from ProfileManagment.GetProfiles, makes sure the current Windows user
    ''' appears exactly once, and selects it. Setting SelectedIndex raises SelectedIndexChanged,
    ''' which loads that user's stored password.
    ''' </summary>
    Public Sub LoadExistingProfiles()
        Dim lsProfile As New List(Of String)
        Dim iIndex As Integer = 0
        Try
            cboUserName.Items.Clear()
            lsProfile = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(lsProfile.ToArray())

            'The user name of the current user should be added in the 
            'profiles list if it is not present.
            If (cboUserName.Items.Count > 0) Then
                ' FindStringExact ignores case and returns -1 when there is no match. So
                ' "CORP\bob" and "corp\bob" count as the same entry, and no second copy is added.
                iIndex = cboUserName.FindStringExact(My.User.Name)
                If (iIndex = -1) Then
                    cboUserName.Items.Add(My.User.Name)
                End If
            Else
                cboUserName.Items.Add(My.User.Name)
            End If

            'Select the current user's user name.
            If (cboUserName.Items.Count > 0) Then
                Dim i As Integer
                i = 0
                i = cboUserName.FindStringExact(My.User.Name)
                ' The block above adds the current user when missing, so this lookup finds a valid
                ' index rather than -1.
                cboUserName.SelectedIndex = i
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, which can leave the combo partly filled with
            ' nothing selected.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")
        End Try
    End Sub
    ''' <summary>
    ''' Enumerates the children of the "WinNT:" provider root, which are the domains and workgroups
    ''' the machine can see, into the combo after a prompt item at index 0. Index 0 is selected at
    ''' the end, so callers must treat index 0 as "nothing chosen". Each child entry is disposed as
    ''' soon as its name is read, and the root is disposed in Finally even on failure.
    ''' </summary>
    Public Sub LoadDomains(ByRef objCombo As ComboBox)
        Dim o As DirectoryEntry
        Dim oChildren As DirectoryEntry

        Try
            objCombo.Items.Clear()
            objCombo.Items.Add("------SELECT A DOMAIN------")
            o = New DirectoryEntry("WinNT:")
            For Each oChildren In o.Children
                If (Not String.IsNullOrEmpty(oChildren.Name.ToString())) Then
                    objCombo.Items.Add(oChildren.Name)
                End If
                oChildren.Dispose()
            Next
            ' The prompt item guarantees at least one entry, so the prompt always ends up
            ' selected.
            If (objCombo.Items.Count > 0) Then
                objCombo.SelectedIndex = 0
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomains")
        Finally
            If Not o Is Nothing Then o.Dispose()
            o = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as LoadDomains for a supplied list of controller names. Null or empty names are
    ''' skipped, and the prompt at index 0 is left selected.
    ''' </summary>
    Public Sub LoadDomainControllers(ByRef objCombo As ComboBox, ByVal Dclist As List(Of String))
        Dim itemName As String
        Try
            objCombo.Items.Clear()
            objCombo.Items.Add("---SELECT A DOMAIN CONTROLLER---")
            For Each itemName In Dclist
                If (Not String.IsNullOrEmpty(itemName)) Then
                    objCombo.Items.Add(itemName)
                End If
            Next
            If (objCombo.Items.Count > 0) Then
                objCombo.SelectedIndex = 0
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomainControllers")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' A checked box means the current Windows logon is used. The typed user name, password and the
    ''' store option do not apply then, so they are disabled. IIf returns Object, which is converted
    ''' to Boolean on assignment.
    ''' </summary>
    Private Sub chkConnectas_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConnectas.CheckedChanged
        Try
            cboUserName.Enabled = IIf(chkConnectas.Checked, False, True)
            txtPassword.Enabled = IIf(chkConnectas.Checked, False, True)
            chkStoreApplet.Enabled = IIf(chkConnectas.Checked, False, True)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkConnectas_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Validates, builds the credentials the same way ConnectToDCWithUpdater does, and uses
    ''' Forest.GetForest as the reachability and credential test. If GetForest throws, control jumps
    ''' to Catch, so no profile is stored and the dialog stays open.
    ''' </summary>
    Private Sub cmkOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim UserName As String = String.Empty
        Dim loggedInasCurrentUser As Boolean = False
        Dim Password As String = String.Empty
        Dim StoreAsProfile As Boolean = False
        Dim bIsUserNamePresentInCombo As Boolean = False
        Dim ForestName As String

        Try
            If (ValidateConnectionDetails()) Then
                ForestName = String.Empty
                ForestName = txtDomainName.Text
                If (chkConnectas.Checked = True) Then
                    loggedInasCurrentUser = True
                    UserName = My.User.Name
                Else
                    loggedInasCurrentUser = False
                    UserName = cboUserName.Text.Trim.ToString()
                End If
                If (chkStoreApplet.Checked = True) Then
                    StoreAsProfile = True
                Else
                    StoreAsProfile = False
                End If
                If (loggedInasCurrentUser = True) Then
                    Password = System.Net.CredentialCache.DefaultNetworkCredentials.Password
                Else
                    ' Trimmed here, so leading and trailing spaces in the typed password are
                    ' dropped before connecting and before the profile is saved.
                    Password = txtPassword.Text.Trim()
                End If

                Dim ctxDirectory As DirectoryContext
                Dim objForest As Forest
                ' The two-argument DirectoryContext binds with the credentials of the running
                ' process. The four-argument form uses the explicit user name and password.
                If loggedInasCurrentUser = True Then
                    ctxDirectory = New DirectoryContext( _
                                     DirectoryContextType.Forest, _
                                                          ForestName _
                                                         )
                Else
                    ctxDirectory = New DirectoryContext( _
                                     DirectoryContextType.Forest, _
                                                          ForestName, _
                                                          UserName, _
                                                          Password _
                                                        )
                End If
                objForest = Forest.GetForest(ctxDirectory)
                ADConnectionManager.GetADDomainListUsingContextFromForest(Cleanup, False, ForestName, UserName, Password, False)
                ' The password is stored when the box is checked. When it is unchecked, a profile
                ' that already exists for this user is still refreshed with the password just
                ' used, and a user without a profile gets none.
                If StoreAsProfile = True Then
                    ProfileManagment.AddProfile(UserName, Password)
                Else
                    If ProfileManagment.IsProfileExists(UserName) Then
                        ProfileManagment.AddProfile(UserName, Password)
                    End If
                End If

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmkOK_Click")
        End Try

    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears the password box, then fills it from the stored profile of the chosen user. If there
    ''' is no such profile and the dialog is in edit mode, it falls back to the
    ''' ForestTempProfileTable row for ConnectInfo.DCName and takes column 2 as the password.
    ''' Otherwise the box stays empty.
    ''' </summary>
    Private Sub cboUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUserName.SelectedIndexChanged
        Dim strUser As String
        Dim row As DataRow

        Try
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not String.IsNullOrEmpty(cboUserName.Text.ToString()) Then
                    strUser = cboUserName.Text.ToString()
                    If ProfileManagment.IsProfileExists(strUser) Then
                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.Text.ToString())
                    Else
                        If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                            row = Nothing
                            If Not (m_ForestConnectInfo Is Nothing) AndAlso (m_ForestConnectInfo.OperationMode = Mode.Edit) Then
                                ' Rows.Find needs a primary key on the table, or it throws and the
                                ' exception is logged. The lookup is keyed by the forest name
                                ' being edited, not by the user, so the fallback password belongs
                                ' to the connection.
                                row = ADConnectionManager.ForestTempProfileTable.Rows.Find(m_ForestConnectInfo.DCName)
                            End If
                            If Not row Is Nothing Then
                                txtPassword.Text = row(2).ToString()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the forest name is not blank after trimming and
    ''' ValidateContextDetails also passes. For example, "   " fails at the first check with a tip
    ''' on the name box. Because the result starts as False, an exception also yields False.
    ''' </summary>
    Private Function ValidateConnectionDetails() As Boolean
        ValidateConnectionDetails = False
        Try
            If String.IsNullOrEmpty(txtDomainName.Text.Trim().ToString()) Then
                ShowTip(Me.StatusTip, "Enter a domain controller name.", Me.txtDomainName, "NTFS Security Auditor", ToolTipIcon.Info)
                ShowTip(Me.StatusTip, "Enter a domain controller name.", Me.txtDomainName, "NTFS Security Auditor", ToolTipIcon.Info)
                ValidateConnectionDetails = False
                Exit Function
            End If
            ValidateConnectionDetails = True
            If (ValidateContextDetails()) Then
                ValidateConnectionDetails = True
            Else
                ValidateConnectionDetails = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
    End Function
    ''' <summary>
    ''' With the current logon selected, everything passes. Otherwise the user name must be
    ''' non-blank and accepted by IsValidAccountName, and the password must be non-blank after
    ''' trimming. For example, "corp\admin" with a password of "   " passes the name checks but
    ''' fails at the password. Each failure shows a tip on the offending control and exits with
    ''' False.
    ''' </summary>
    Public Function ValidateContextDetails() As Boolean
        ValidateContextDetails = False
        Try
            If Not chkConnectas.Checked Then
                If (String.IsNullOrEmpty(cboUserName.Text.Trim().ToString())) Then
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                    ValidateContextDetails = False
                    Exit Function
                End If
                If (IsValidAccountName(cboUserName.Text.Trim().ToString())) Then
                    ValidateContextDetails = True
                    ' A password made only of spaces counts as empty.
                    If (String.IsNullOrEmpty(txtPassword.Text.Trim().ToString())) Then
                        ShowTip(Me.StatusTip, "Password field cannot be empty.", Me.txtPassword, "NTFS Security Auditor", ToolTipIcon.Info)
                        ShowTip(Me.StatusTip, "Password field cannot be empty.", Me.txtPassword, "NTFS Security Auditor", ToolTipIcon.Info)
                        ValidateContextDetails = False
                        Exit Function
                    Else
                        ValidateContextDetails = True
                    End If
                Else
                    ValidateContextDetails = False
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", Me.cboUserName, "NTFS Security Auditor", ToolTipIcon.Info)
                    Exit Function
                End If
            Else
                ValidateContextDetails = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try
    End Function
    ''' <summary>
    ''' Makes sure the settings file exists. If it is missing, an empty DataSet named
    ''' CONNECTIONPROFILE is written there, which yields a document whose root element is that name.
    ''' It returns True when the file was already present or was written, and False only when
    ''' WriteXml throws.
    ''' </summary>
    Private Function CheckandCreateForestConnectionSettings(ByVal FilePath As String, ByVal ForestName As String, ByVal iOperation As Integer, ByVal bConnect As Boolean, _
                                                             ByVal strUsername As String, ByVal bStoreApplet As Boolean, ByVal sConnectionStatus As String) As Boolean
        Dim dsForestSettings As New DataSet("CONNECTIONPROFILE")
        CheckandCreateForestConnectionSettings = False
        Try
            If Not File.Exists(FilePath) Then
                dsForestSettings.WriteXml(FilePath)
                CheckandCreateForestConnectionSettings = True
            Else
                CheckandCreateForestConnectionSettings = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateForestConnectionSettings")
        Finally
            dsForestSettings = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Runs from Load in edit mode. The forest name is shown and made read-only so the edited entry
    ''' keeps its key. Stored credentials are restored only when the saved entry did not use the
    ''' current logon, and unchecking chkConnectas raises CheckedChanged, which re-enables the
    ''' credential controls before they are filled.
    ''' </summary>
    Public Sub MakeEditSelection()
        Dim Openconnectiondialog As Boolean = False
        Try
            If (m_ForestConnectInfo.OperationMode = Mode.Edit) Then
                Me.txtDomainName.Text = m_ForestConnectInfo.DCName
                Me.txtDomainName.ReadOnly = True
                ' Openconnectiondialog is a local set to False above, so the False branch is the
                ' one taken.
                If (Openconnectiondialog = True) Then
                    InvalidateEditSelection(True)
                Else
                    InvalidateEditSelection(False)
                End If
                If (m_ForestConnectInfo.Connect = False) Then
                    Me.chkConnectas.Checked = False
                    Me.cboUserName.Text = m_ForestConnectInfo.UserName
                    Me.chkStoreApplet.Checked = m_ForestConnectInfo.StoreApplet
                    ' Called explicitly because setting the combo's Text is not relied on to raise
                    ' SelectedIndexChanged.
                    LoadEditPassword()
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEditSelection")
        End Try
    End Sub
    ''' <summary>
    ''' Appends one row of domain, user and password to HideGrid. Rows.Add returns the index of the
    ''' new row, which replaces the count read just before. An unset grid or too few columns ends in
    ''' a logged exception.
    ''' </summary>
    Public Sub AddNewRowToGrid(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        Dim iRowCount As Integer = 0
        Try
            iRowCount = m_HideGrid.Rows.Count
            iRowCount = m_HideGrid.Rows.Add()
            m_HideGrid.Rows(iRowCount).Cells(0).Value = DomainName
            m_HideGrid.Rows(iRowCount).Cells(1).Value = UserName
            m_HideGrid.Rows(iRowCount).Cells(2).Value = Password
            m_HideGrid.Update()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNewRowToGrid")
        End Try
    End Sub
    ''' <summary>
    ''' Work routine of the "MakeConnection" process and the source of the list that View Domains
    ''' shows. It validates, confirms the forest through GetForest, looks up the primary domain
    ''' controller, asks ADConnectionManager for the domain list, and then updates the profile. Any
    ''' exception is shown in a message box owned by the updater window and logged, and m_DomainList
    ''' then keeps its earlier contents.
    ''' </summary>
    Public Sub ConnectToDCWithUpdater()
        Dim UserName As String = String.Empty
        Dim loggedInasCurrentUser As Boolean = False
        Dim Password As String = String.Empty
        Dim StoreAsProfile As Boolean = False
        Dim bIsUserNamePresentInCombo As Boolean = False
        Dim ForestName As String

        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating connection details ...")
            If (ValidateConnectionDetails()) Then
                ForestName = String.Empty
                Dim DcName As String = String.Empty
                ForestName = txtDomainName.Text
                If (chkConnectas.Checked = True) Then
                    loggedInasCurrentUser = True
                    UserName = My.User.Name
                Else
                    loggedInasCurrentUser = False
                    UserName = cboUserName.Text.Trim.ToString()
                End If
                If (chkStoreApplet.Checked = True) Then
                    StoreAsProfile = True
                Else
                    StoreAsProfile = False
                End If
                If (loggedInasCurrentUser = True) Then
                    Password = System.Net.CredentialCache.DefaultNetworkCredentials.Password
                Else
                    ' Not trimmed here, so spaces around the password are sent as typed, even
                    ' though validation trims them when testing for emptiness.
                    Password = txtPassword.Text
                End If

                Dim ctxDirectory As DirectoryContext
                Dim objForest As Forest
                If loggedInasCurrentUser = True Then
                    ctxDirectory = New DirectoryContext( _
                                     DirectoryContextType.Forest, _
                                                          ForestName _
                                                         )
                Else
                    ctxDirectory = New DirectoryContext( _
                                     DirectoryContextType.Forest, _
                                                          ForestName, _
                                                          UserName, _
                                                          Password _
                                                        )
                End If
                objForest = Forest.GetForest(ctxDirectory)
                ' The Forest object is only needed to prove the forest can be reached, so it is
                ' released at once.
                objForest.Dispose()
                ' The result may carry a leading UNC prefix. For example, "\\DC01.corp.local"
                ' becomes "DC01.corp.local" after the Replace below. The VB literal "\\" is two
                ' backslashes, and every such pair is removed.
                DcName = GetPDCName(ForestName, False)
                If (Not String.IsNullOrEmpty(DcName)) Then
                    DcName = DcName.Replace("\\", "").Trim()
                End If

                ' The second argument is False and the credential flag picks between explicit and
                ' process credentials inside ADConnectionManager. Updater.UpdaterUI is passed as
                ' the owner window for any UI that call raises.
                m_DomainList = ADConnectionManager.GetADDomainListUsingForestName(DcName, False, ForestName, UserName, Password, loggedInasCurrentUser, Updater.UpdaterUI)
                ' With storing off, an existing profile for this user is still overwritten with
                ' the password just used, unless the current logon is used. A user without a
                ' profile gets none.
                If StoreAsProfile = True AndAlso Not loggedInasCurrentUser Then
                    ProfileManagment.AddProfile(UserName, Password)
                Else
                    If ProfileManagment.IsProfileExists(UserName) AndAlso Not loggedInasCurrentUser Then
                        ProfileManagment.AddProfile(UserName, Password)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Updater.UpdaterUI, ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToDcWithUpdater")
        End Try
    End Sub
    ''' <summary>
    ''' Another connect flow that binds through ADConnectionManager.MakeForestBinding without first
    ''' calling ValidateConnectionDetails. It refreshes the profile, ensures the settings XML
    ''' exists, and saves the connection through SaveInForestConnectionTable. The dialog closes with
    ''' OK only when that save returns True, and the port is always passed as 0.
    ''' </summary>
    Public Sub ConnectToDCWithUpdateruuuu()
        Dim UserName As String = String.Empty
        Dim StoreAsProfile As Boolean = False
        Dim bIsUserNamePresentInCombo As Boolean = False
        Dim loggedInasCurrentUser As Boolean = False
        Dim ConnectionStatus As String = String.Empty
        Dim Password As String = String.Empty
        Dim ForestName As String = String.Empty
        Dim iPort As Integer = 0

        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating...")
            If (chkConnectas.Checked = True) Then
                loggedInasCurrentUser = True
                UserName = My.User.Name
            Else
                loggedInasCurrentUser = False
                UserName = cboUserName.Text.Trim.ToString()
            End If

            If chkStoreApplet.Checked = True Then
                StoreAsProfile = True
            Else
                StoreAsProfile = False
            End If
            ' Switches to "Connected" only after the bind succeeds. Saving happens only inside
            ' that success branch, so the saved status is "Connected".
            ConnectionStatus = "Not Connected"
            If (loggedInasCurrentUser = True) Then
                Password = System.Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                Password = txtPassword.Text.Trim()
            End If

            ForestName = txtDomainName.Text
            Updater.OnProcessStatusUpdate("Contacting global catalog server:" + Space(1) + ForestName)
            If (ADConnectionManager.MakeForestBinding(ForestName, UserName, Password, loggedInasCurrentUser, Updater.UpdaterUI)) Then
                ConnectionStatus = "Connected"
                If StoreAsProfile = True Then
                    ProfileManagment.AddProfile(UserName, Password)
                    ' Once the profile holds the password, this forest's row in the temporary
                    ' table is removed.
                    ADConnectionManager.RemoveEntryFromForestTempTable(ForestName)
                Else
                    If ProfileManagment.IsProfileExists(UserName) Then
                        ProfileManagment.AddProfile(UserName, Password)
                        ADConnectionManager.RemoveEntryFromForestTempTable(ForestName)
                    End If
                End If
                Updater.OnProcessStatusUpdate("Saving connection details....")
                If CheckandCreateForestConnectionSettings(Path.Combine(CurrentPath("Settings", True), "ForestConnectionDetails.xml"), ForestName, iPort, loggedInasCurrentUser, UserName, StoreAsProfile, ConnectionStatus) Then
                    Dim bIsEditing As Boolean = False
                    ' Tells SaveInForestConnectionTable whether it is updating the entry being
                    ' edited rather than adding a new one.
                    If (Not (m_ForestConnectInfo Is Nothing) AndAlso (m_ForestConnectInfo.OperationMode = Mode.Edit)) Then
                        bIsEditing = True
                    End If
                    If ADConnectionManager.SaveInForestConnectionTable(Updater.UpdaterUI, ForestName, iPort, loggedInasCurrentUser, _
                                                   UserName, StoreAsProfile, ConnectionStatus, Password, bIsEditing) Then
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If

                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToDCWithUpdater")
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches on the name given to Updater.StartProcess. "MakeConnection" comes from View
    ''' Domains and "AllDomains" from OK when nothing is selected. Names must match exactly, and any
    ''' other name does nothing. Marquee style is used because the work reports only text, not a
    ''' measurable amount of progress.
    ''' </summary>
    Private Sub Updater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles Updater.ProcessStart
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Select Case e.ProcessName

            Case "MakeConnection"
                ConnectToDCWithUpdater()
            Case "AllDomains"
                ConnectToDCWithUpdaterForAllDomains()

        End Select
    End Sub
    ''' <summary>
    ''' Same lookup as cboUserName_SelectedIndexChanged, but it reads the profile password through
    ''' SelectedItem. It is called only from MakeEditSelection, which runs only when ConnectInfo is
    ''' set, so ConnectInfo is used without a null check.
    ''' </summary>
    Public Sub LoadEditPassword()
        Dim strUser As String
        Dim row As DataRow

        Try
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If Not String.IsNullOrEmpty(cboUserName.Text.ToString()) Then
                    strUser = cboUserName.Text.ToString()
                    If ProfileManagment.IsProfileExists(strUser) Then
                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.SelectedItem.ToString())
                    Else
                        If ADConnectionManager.ForestTempProfileTable.Rows.Count > 0 Then
                            row = Nothing
                            If (m_ForestConnectInfo.OperationMode = Mode.Edit) Then
                                row = ADConnectionManager.ForestTempProfileTable.Rows.Find(m_ForestConnectInfo.DCName)
                            End If
                            If Not row Is Nothing Then
                                txtPassword.Text = row(2).ToString()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEditPassword")
        End Try
    End Sub
    ''' <summary>
    ''' Only the label's Enabled state changes. The text box is locked separately by
    ''' MakeEditSelection.
    ''' </summary>
    Public Sub InvalidateEditSelection(ByVal isEnabled As Boolean)
        Try
            lblDomainName.Enabled = isEnabled
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditSelection")
        End Try
    End Sub
    Private Sub PictureBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        ' hh.exe opens a compiled help file. The part after "::/" names the topic page inside the
        ' file, which is resolved from the application's startup folder.
        System.Diagnostics.Process.Start("hh.exe", Application.StartupPath + "\NTFS Security Auditor.chm::/HowdoI/Profile Manager/Profile_Manager_Settings.htm")
    End Sub
    ''' <summary>
    ''' Validates, then gathers the checked domain nodes. Each gathered domain is saved with
    ''' CurrentForest, port 0, the combo's user name, status "Not Connected" and an empty password.
    ''' For example, with "a.corp" checked and "b.corp" unchecked, only "a.corp" is saved. With no
    ''' tree loaded or every node unchecked, the "AllDomains" process connects again and saves every
    ''' domain in the forest.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If (ValidateConnectionDetails()) Then
                CollectSelectedNodes()
                If (LoadedDomains.Keys.Count > 0) Then
                    For Each itemName As String In LoadedDomains.Keys
                        Dim sValue As String = String.Empty
                        LoadedDomains.TryGetValue(itemName, sValue)
                        ' The value from LoadedDomains is the parent node text, which is empty for
                        ' the root-level nodes this form creates. That is why CurrentForest is
                        ' passed as the forest instead.
                        ADConnectionManager.SaveInConnectionTableForEnumDomains(itemName, CurrentForest, 0, False, Me.cboUserName.Text, True, "Not Connected", "", False)
                    Next
                Else
                    Updater.StartProcess(Nothing, "AllDomains", Nothing)
                End If
                ' The dialog closes with OK after StartProcess returns, whatever the outcome of
                ' the connection.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The tree is reloaded from m_DomainList even when validation fails. In that case it shows the
    ''' list from an earlier successful connection, or nothing.
    ''' </summary>
    Private Sub cmdViewDomains_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewDomains.Click
        If (ValidateConnectionDetails()) Then
            Updater.StartProcess(Nothing, "MakeConnection", Nothing)
        End If
        LoadCollectedDomains(m_DomainList)
        grpDomains.Visible = True
    End Sub
    ''' <summary>
    ''' Clears the tree and adds one root node per domain, keyed and labelled by its name, tagged
    ''' DOM_ITEM and checked by default. The caption and CurrentForest are rewritten on each pass,
    ''' so the last entry wins. For example,
    ''' {"corp.local":"corp.local","emea.corp.local":"corp.local"} gives the caption "Domains in
    ''' forest [ corp.local ]" and two checked nodes. An empty dictionary leaves an empty tree and
    ''' the caption unchanged.
    ''' </summary>
    Public Sub LoadCollectedDomains(ByVal lsDomainList As Dictionary(Of String, String))
        Dim itemName As String
        Dim FourestName As String
        Try
            Me.trvDomains.Nodes.Clear()
            For Each itemName In lsDomainList.Keys
                FourestName = String.Empty
                lsDomainList.TryGetValue(itemName, FourestName)
                Me.grpDomains.Text = "Domains in forest [" + Space(1) + FourestName + Space(1) + "]"
                CurrentForest = FourestName
                If (Not Me.trvDomains.Nodes.ContainsKey(itemName)) Then
                    Me.trvDomains.Nodes.Add(itemName, itemName).Tag = DOM_ITEM
                    Me.trvDomains.Nodes(itemName).Checked = True
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadCollectedDomains")
        End Try
    End Sub
    ''' <summary>
    ''' Saves every domain in the dictionary without touching the tree, using the given user name,
    ''' port 0, status "Not Connected" and an empty password. CurrentForest is left at the forest of
    ''' the last entry.
    ''' </summary>
    Public Sub LoadAllCollectedDomains(ByVal lsDomainList As Dictionary(Of String, String), ByVal strUserName As String)
        Dim itemName As String
        Dim FourestName As String
        Try
            For Each itemName In lsDomainList.Keys
                FourestName = String.Empty
                lsDomainList.TryGetValue(itemName, FourestName)
                CurrentForest = FourestName
                ADConnectionManager.SaveInConnectionTableForEnumDomains(itemName, CurrentForest, 0, False, strUserName, True, "Not Connected", "", False)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadAllCollectedDomains")
        End Try
    End Sub
    ''' <summary>
    ''' Nodes with ImageKey "Report" are ignored. For other nodes, when
    ''' IgnoreKeyboardInputForNodeSelection returns False, the node is flipped, its parents and
    ''' children are updated to match the flipped state, and the node is flipped back. Only the
    ''' relatives keep the new state, and the node ends as it was before this handler ran.
    ''' </summary>
    Private Sub trvDomains_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles trvDomains.KeyDown
        Dim KeyCode As Short = e.KeyCode
        Dim Nde As TreeNode
        ' Keys.Shift, Control and Alt occupy bits &H10000, &H20000 and &H40000, so integer
        ' division leaves 1, 2 and 4. For example, Ctrl+Shift+A has KeyData &H30041, which gives
        ' 3.
        Dim Shift As Short = e.KeyData \ &H10000
        mSelHandledByKey = False
        If trvDomains.SelectedNode Is Nothing Then
            Exit Sub
        Else
            If trvDomains.SelectedNode.ImageKey <> "Report" Then

                mSelHandledByKey = IgnoreKeyboardInputForNodeSelection(KeyCode)
                If (Not mSelHandledByKey) Then
                    KeyCode = 0
                    Nde = trvDomains.SelectedNode
                    Nde.Checked = IIf(Nde.Checked = True, False, True)
                    If Nde.GetNodeCount(False) = 0 Then
                        SetParentNode(Nde)
                    Else
                        SetChildNodes(Nde, Nde.Checked)
                        If Not Nde.Parent Is Nothing Then
                            SetParentNode(Nde)
                        End If
                    End If
                    Nde.Checked = IIf(Nde.Checked = True, False, True)
                End If

            Else
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' Walks from the node's parent up to the root. Each ancestor is checked only when its direct
    ''' child count equals what GetChildSelCount returns for it, and unchecked otherwise. For
    ''' example, a parent with three children, two checked, becomes unchecked. Root-level nodes,
    ''' which are all this form creates, exit at once.
    ''' </summary>
    Public Sub SetParentNode(ByRef ANode As TreeNode)
        Dim Nde As TreeNode
        If ANode.Parent Is Nothing Then Exit Sub
        If ANode.Checked And Not ANode.Checked Then Exit Sub
        Nde = ANode.Parent
        While Not Nde Is Nothing
            If Nde.GetNodeCount(False) = GetChildSelCount(Nde) Then
                Nde.Checked = True
            Else
                Nde.Checked = False
            End If
            Nde = Nde.Parent
        End While
    End Sub
    ''' <summary>
    ''' Sets the check state of descendants up to three levels below ANode to blnCheck, and leaves
    ''' deeper levels alone. The return value counts the nodes whose state actually changed. For
    ''' example, two leaf children, one already matching, give 1. The count starts at the Short
    ''' default of 0.
    ''' </summary>
    Public Function SetChildNodes(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Short
        Dim Nde As TreeNode
        Dim CNde As TreeNode
        Dim INode As TreeNode
        Nde = ANode.FirstNode
        Do Until Nde Is Nothing
            ' GetNodeCount returns an Integer, which is treated as True when non-zero, so this
            ' branch handles children that have children of their own.
            If Nde.GetNodeCount(False) Then
                If Nde.Checked = True Or Not Nde.Checked Then
                    If Nde.Checked <> IIf(blnCheck, True, False) Then SetChildNodes = SetChildNodes + 1
                    Nde.Checked = IIf(blnCheck, True, False)
                End If
                CNde = Nde.FirstNode
                Do Until CNde Is Nothing
                    If CNde.Checked = True Or Not CNde.Checked Then
                        If CNde.Checked <> IIf(blnCheck, True, False) Then SetChildNodes = SetChildNodes + 1
                        CNde.Checked = IIf(blnCheck, True, False)
                    End If
                    If CNde.GetNodeCount(False) Then
                        INode = CNde.FirstNode
                        Do Until INode Is Nothing
                            If INode.Checked = True Or Not INode.Checked Then
                                If INode.Checked <> IIf(blnCheck, True, False) Then SetChildNodes = SetChildNodes + 1
                                INode.Checked = IIf(blnCheck, True, False)
                            End If
                            INode = INode.NextNode
                        Loop
                    Else
                        If CNde.Checked = True Or Not CNde.Checked Then
                            If CNde.Checked <> IIf(blnCheck, True, False) Then SetChildNodes = SetChildNodes + 1
                            CNde.Checked = IIf(blnCheck, True, False)
                        End If
                    End If
                    CNde = CNde.NextNode
                Loop
            Else
                If Nde.Checked = True Or Not Nde.Checked Then
                    If Nde.Checked <> IIf(blnCheck, True, False) Then SetChildNodes = SetChildNodes + 1
                    Nde.Checked = IIf(blnCheck, True, False)
                End If
            End If
            Nde = Nde.NextNode
        Loop
    End Function
    ''' <summary>
    ''' Skips once after a key-handled selection. "Report" nodes only receive focus and selection.
    ''' Other nodes push their current check state to their children and then refresh their
    ''' ancestors.
    ''' </summary>
    Private Sub trvDomains_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvDomains.NodeMouseClick
        Dim Nde As TreeNode = e.Node
        Dim Result As Short
        If mSelHandledByKey Then
            mSelHandledByKey = False
            Exit Sub
        End If
        If Nde.ImageKey <> "Report" Then

            If Nde.GetNodeCount(False) = 0 Then
                SetParentNode(Nde)

            Else
                Result = SetChildNodes(Nde, Nde.Checked)
                If Not Nde.Parent Is Nothing Then
                    SetParentNode(Nde)
                End If
            End If
        Else
            trvDomains.Focus()
            trvDomains.SelectedNode = Nde
        End If
    End Sub
    ''' <summary>
    ''' For each root node, adds it when checked and then searches its subtree. SearchSubNodes adds
    ''' the root again, and each checked child is reached twice as well, but the ContainsKey test in
    ''' AddSelecetedPermisisonstoList absorbs the repeats.
    ''' </summary>
    Public Sub CollectSelectedNodes()
        Dim Nde As TreeNode
        For Each Nde In trvDomains.Nodes
            If Nde.Checked Then
                AddSelecetedPermisisonstoList(Nde)
            End If
            SearchSubNodes(Nde)
        Next
    End Sub
    ''' <summary>
    ''' Depth-first recursion over the whole subtree, with no depth limit, unlike SetChildNodes.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Dim Nde As TreeNode
        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each Nde In PresentNode.Nodes
                    If Nde.Checked Then
                        AddSelecetedPermisisonstoList(Nde)

                    End If
                    SearchSubNodes(Nde)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNode")
        End Try
    End Sub
    ''' <summary>
    ''' Records a checked domain node as domain name mapped to parent text, which is empty for root
    ''' nodes. A node whose Tag is Nothing makes StartsWith throw, and that exception is logged and
    ''' the node skipped.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoList(ByVal CurrentNode As TreeNode)
        Dim NodeTag As String = String.Empty
        Dim ForestName As String = String.Empty
        Dim DomianName As String = String.Empty
        Try
            NodeTag = CurrentNode.Tag
            If Not CurrentNode.Parent Is Nothing Then
                ForestName = CurrentNode.Parent.Text
            End If
            DomianName = CurrentNode.Text
            If NodeTag.StartsWith(DOM_ITEM) Then
                If (Not LoadedDomains.ContainsKey(DomianName)) Then
                    LoadedDomains.Add(DomianName, ForestName)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSelecetedPermisisonstoList")
        End Try
    End Sub
    ''' <summary>
    ''' Work routine of the "AllDomains" process. It follows the same connect, controller lookup,
    ''' domain list and profile steps as ConnectToDCWithUpdater, then saves every domain found
    ''' through LoadAllCollectedDomains. Failures are shown in a message box owned by the updater
    ''' window and logged, and nothing is saved then.
    ''' </summary>
    Public Sub ConnectToDCWithUpdaterForAllDomains()
        Dim UserName As String = String.Empty
        Dim loggedInasCurrentUser As Boolean = False
        Dim Password As String = String.Empty
        Dim StoreAsProfile As Boolean = False
        Dim bIsUserNamePresentInCombo As Boolean = False
        Dim ForestName As String

        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating connection details ...")
            If (ValidateConnectionDetails()) Then
                ForestName = String.Empty
                ForestName = txtDomainName.Text
                If (chkConnectas.Checked = True) Then
                    loggedInasCurrentUser = True
                    UserName = My.User.Name
                Else
                    loggedInasCurrentUser = False
                    UserName = cboUserName.Text.Trim.ToString()
                End If
                If (chkStoreApplet.Checked = True) Then
                    StoreAsProfile = True
                Else
                    StoreAsProfile = False
                End If
                If (loggedInasCurrentUser = True) Then
                    Password = System.Net.CredentialCache.DefaultNetworkCredentials.Password
                Else
                    Password = txtPassword.Text
                End If

                Dim ctxDirectory As DirectoryContext
                Dim objForest As Forest
                If loggedInasCurrentUser = True Then
                    ctxDirectory = New DirectoryContext( _
                                     DirectoryContextType.Forest, _
                                                          ForestName _
                                                         )
                Else
                    ctxDirectory = New DirectoryContext( _
                                     DirectoryContextType.Forest, _
                                                          ForestName, _
                                                          UserName, _
                                                          Password _
                                                        )
                End If
                objForest = Forest.GetForest(ctxDirectory)
                objForest.Dispose()
                Dim DcName As String = String.Empty
                DcName = GetPDCName(ForestName, False)
                If (Not String.IsNullOrEmpty(DcName)) Then
                    DcName = DcName.Replace("\\", "").Trim()
                End If

                m_DomainList = ADConnectionManager.GetADDomainListUsingForestName(DcName, False, ForestName, UserName, Password, loggedInasCurrentUser, Updater.UpdaterUI)
                ' Profiles are never written for the current logon. With storing off, an existing
                ' profile for the typed user is still refreshed with this password.
                If StoreAsProfile = True AndAlso Not loggedInasCurrentUser Then
                    ProfileManagment.AddProfile(UserName, Password)
                Else
                    If ProfileManagment.IsProfileExists(UserName) AndAlso Not loggedInasCurrentUser Then
                        ProfileManagment.AddProfile(UserName, Password)
                    End If
                End If
                ' Uses m_DomainList only after the fetch above has replaced it, so the domains
                ' saved are those just read from this forest.
                LoadAllCollectedDomains(m_DomainList, UserName)
            End If
        Catch ex As Exception
            MessageBox.Show(Updater.UpdaterUI, ex.Message, "NTFS Security Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToDcWithUpdaterForAllDomains")
        End Try
    End Sub
End Class
