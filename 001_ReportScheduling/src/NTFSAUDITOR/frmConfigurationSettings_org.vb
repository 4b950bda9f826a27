' Runs a modal settings dialog: a tree on the left picks which panel sits in front, matching each
' node's Tag against the node constants below, and most handlers act only while their own node is
' selected. The OK path runs the e-mail check first and then the database check, and each one
' closes the dialog itself when it accepts. The chosen back end, authentication mode, SQL user and
' enumeration mode live in shared ADConnectionManager state, which both fills the controls and
' receives the accepted values. Stored credentials come from ProfileManagment, and their
' descriptions are kept apart in ProfileDetails.xml under the Settings folder. Work started
' through the status updater under the names "Load" and "SQLDB" comes back through its
' ProcessStart handler, which reloads profiles or checks the database tables.
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace NTFSAUDITOR
''' <summary>
''' Each handler body sits in its own Try block and logs failures through WriteToLog, so an error
''' leaves the dialog open in whatever state it reached.
''' </summary>
Public Class frmConfigurationSettings_org


#Region "Variable Declaration"

    ''' <summary>
    ''' Passed as the module argument to every WriteToLog call in this class, so every log entry
    ''' from this dialog carries the same prefix.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFS Security Auditor" & "NTFSAUDITOR-Main-frmConfigurationSettings"

    ''' <summary>
    ''' Tree node tags. AfterSelect, the OK path and the button handlers compare these with
    ''' trvSettings.SelectedNode.Tag, so they must match the Tag values given to the tree nodes.
    ''' </summary>
    Public Const APP_NODE As String = "ntfsauditnode"
    Public Const EMAIL_NODE As String = "emailnode"
    Public Const SQL_NODE As String = "sqlnode"
    Public Const CONNECTION_NODE As String = "connection"
    Public Const ENUMERATION_NODE As String = "enumeration"
    Public Const PROFILE_NODE As String = "profilemanager"
    ''' <summary>
    ''' Tool strip item tags, compared with e.ClickedItem.Tag in ConMgrOptions_ItemClicked to choose
    ''' add, edit, delete or properties for domain credentials.
    ''' </summary>
    Public Const NEW_CONNECTION As String = "newconnection"
    Public Const EDIT_CONNECTION As String = "editconnection"
    Public Const DELETE_CONNECTION As String = "deleteconnection"
    Public Const PROPERTIES As String = "properties"
    Public Const FOREST_NODE As String = "forestnode"
    Public Const NEW_FOREST As String = "newforest"
    Public Const EDIT_FOREST As String = "editforest"
    Public Const DELETE_FOREST As String = "deleteforest"

    Dim m_EventId As String = String.Empty
    ''' <summary>
    ''' Backing field for ToSelectNodeTag. When it is empty, Load selects the first root node.
    ''' </summary>
    Dim m_ToSelectNodeTag As String = String.Empty

#End Region

#Region "Property Declaration"

    ''' <summary>
    ''' StartProcess on this object comes back to StatusUpdater_ProcessStart with the process name
    ''' given, and the name picks the work that runs.
    ''' </summary>
    Dim WithEvents statusupdater As New Pelvera.Office.Application.UI.ProcessStatusUpdater(False)

#End Region

#Region "Property Procedures"

    ''' <summary>
    ''' Must be set before the form loads. A non-empty value is used as a key into the children of
    ''' the first root node, so it must equal that child's Name. A key with no match gives Nothing,
    ''' which leaves no node selected.
    ''' </summary>
    Public Property ToSelectNodeTag() As String
        Get
            Return m_ToSelectNodeTag
        End Get
        Set(ByVal value As String)
            m_ToSelectNodeTag = value
        End Set
    End Property

    Public Property EventId() As String
        Get
            Return m_EventId
        End Get
        Set(ByVal value As String)
            m_EventId = value
        End Set
    End Property

#End Region

#Region "Event Procedures"

    ''' <summary>
    ''' OK works only on the e-mail and SQL nodes. ValidateEmailSettings returns no status, so the
    ''' e-mail node is handled entirely inside it. The method goes on only when ValidateSQLSettings
    ''' returns True, which needs the SQL node to be selected. On any other node, including the
    ''' e-mail node, the database options and evaluation steps below are skipped.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        Try
            ValidateEmailSettings()

            ' False covers three cases: a node other than SQL, a validation tip, or a failed
            ' server check. In every one of them nothing below runs.
            If Not ValidateSQLSettings() Then
                Return
            End If

            Dim IsAppEvalSuccess As Boolean = False

            ' Sets ADConnectionManager.BackEndDatabase from the radio buttons, and the evaluation
            ' refresh that follows depends on that value.
            Call SetDataBaseOptions()

            ' The evaluation type is read right after this call, so the call has to come first.
            StartupHelpers.CheckEval(False)
            If mGlob.gVssEvalType = mGlob.VSSEvalType.Evaluation Then
                ' The count is reset before the list is fetched, so if the list stays Nothing the
                ' count remains 0. A list with indices 0 to 2 has UBound 2, which gives a count of
                ' 3.
                ReportConstants.giAppEvaluationDomainCount = 0
                DatabaseHelper.GetAppEvalDomainList(ReportConstants.gvarAppEvaluationDomainList)
                If Not IsNothing(ReportConstants.gvarAppEvaluationDomainList) Then
                    DatabaseHelper.SetAppEvalDomainCount(UBound(ReportConstants.gvarAppEvaluationDomainList) + 1)
                End If
            End If

            IsAppEvalSuccess = True

            If mGlob.gVssEvalType = mGlob.VSSEvalType.Evaluation Then 'if evaluation is turned on.
                IsAppEvalSuccess = True
                If Not IsAppEvalSuccess Then ' evaluation failure.
                    My.Forms.MainForm.Close()
                End If
            End If

        Catch ex As Exception
            ' Err() reflects the exception just caught, so its number and description are logged
            ' along with the method name. The exception is not rethrown.
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "OK_Button_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Applies to the SQL node only, and tolerates a missing tree or selection. It brings the
    ''' enabled state of the SQL fields in line with the database radios and writes the chosen back
    ''' end into ADConnectionManager. It differs from optMDBDatabase_CheckedChanged in that it
    ''' stores BackEndDatabase.
    ''' </summary>
    Public Sub SetDataBaseOptions()
        Try
            If Not trvSettings Is Nothing Then
                If Not trvSettings.SelectedNode Is Nothing Then
                    If trvSettings.SelectedNode.Tag = SQL_NODE Then
                        ' Every SQL connection field is usable only while the SQL Server option is
                        ' checked. Choosing Access greys them all out.
                        SqlAuthRadioButton.Enabled = SqlDatabaseRadioButton.Checked
                        SqlServerNameTextBox.Enabled = SqlDatabaseRadioButton.Checked
                        WindowsAuthRadioButton.Enabled = SqlDatabaseRadioButton.Checked
                        SqlUserNameComboBox.Enabled = SqlDatabaseRadioButton.Checked
                        SqlPasswordTextBox.Enabled = SqlDatabaseRadioButton.Checked
                        If SqlAuthRadioButton.Checked Then
                            ' Narrows the user name and password fields further, so they stay
                            ' enabled only under SQL authentication.
                            optSQLAuth_CheckedChanged(New System.Object, New System.EventArgs)
                        End If
                        If AccessDatabaseRadioButton.Checked Then
                            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                        ElseIf SqlDatabaseRadioButton.Checked Then
                            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                ' ValidateSQLSettings stores SQLAuthentication, and any mode other
                                ' than WindowsAuthentication selects it here.
                                If ADConnectionManager.CurrentAuthMode <> mGlob.AuthenticationMode.WindowsAuthentication Then
                                    ' Setting Checked raises CheckedChanged only when the value
                                    ' actually changes.
                                    SqlAuthRadioButton.Checked = True
                                    SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
                                Else
                                    WindowsAuthRadioButton.Checked = True
                                End If
                                ' Called directly because the radio assignments above may not
                                ' raise CheckedChanged when the value is already set, and the user
                                ' and password enabled state still has to match the final radio
                                ' state.
                                optSQLAuth_CheckedChanged(New System.Object, New System.EventArgs)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "SetDataBaseOptions")
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            ' Because MakeButtonChanges relabels this button to Close on nodes that apply changes
            ' at once, it serves as both Cancel and Close.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "Cancel_Button_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Runs every time the form is activated, for example after a connection or forest dialog
    ''' closes, so the edit, delete and connect buttons follow the current grid row counts.
    ''' </summary>
    Private Sub frmConfigurationSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        InvalidateEditItems()
    End Sub

    Private Sub frmConfigurationSettings_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CausesValidationChanged

    End Sub

    ''' <summary>
    ''' Setting SelectedNode raises AfterSelect, so the matching panel and header appear before the
    ''' data loads. After that the saved e-mail settings, the profile list (through the "Load"
    ''' process), the domain connections, the enumeration settings and the SQL user and
    ''' authentication controls are filled in that order.
    ''' </summary>
    Private Sub frmConfigurationSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strSMTPServerName As String = String.Empty
        Dim strSenderEMailId As String = String.Empty

        Try
            trvSettings.ExpandAll()

            If String.IsNullOrEmpty(ToSelectNodeTag) Then
                ' Needs at least one root node. With an empty tree the indexer throws, and the
                ' catch logs it, which skips all the loading below.
                trvSettings.SelectedNode = trvSettings.Nodes(0)
            Else
                trvSettings.SelectedNode = trvSettings.Nodes(0).Nodes(ToSelectNodeTag)
            End If

            'Loads the saved SMTP server and sender e-mail address into the text boxes.
            DatabaseHelper.GetPreviousSettings(strSMTPServerName, strSenderEMailId)
            ' Both values come back through ByRef arguments of GetPreviousSettings and are shown
            ' as stored.
            SmtpServerTextBox.Text = strSMTPServerName
            FromAddressTextBox.Text = strSenderEMailId

            ' Fills the profile list view through LoadExistingProfiles via the ProcessStart
            ' handler.
            statusupdater.StartProcess(Me, "Load", Nothing)

            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
            ' Runs after the grid is filled, so the connection buttons reflect the rows just
            ' loaded.
            InvalidateEditItems()

            DatabaseHelper.InitializeEnumSettings()

            ' Fills the SQL user combo with stored profiles and selects the saved SQL user, adding
            ' that name when it is missing. The selection can also fill the password through
            ' cboSQLUserName_SelectedIndexChanged.
            LoadUserCreatedProfiles(SqlUserNameComboBox, ADConnectionManager.SQLServerUserName)

            SqlServerNameTextBox.Text = ADConnectionManager.SQLServerName

            ' Uses the same rule as the comment in SetDataBaseOptions: any stored mode other than
            ' Windows checks the SQL authentication radio and shows the stored user.
            If ADConnectionManager.CurrentAuthMode <> mGlob.AuthenticationMode.WindowsAuthentication Then
                SqlAuthRadioButton.Checked = True
                SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
            Else
                WindowsAuthRadioButton.Checked = True
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "frmConfigurationSettings_Load")
        End Try

    End Sub

#End Region

#Region " Public Method "

    ''' <summary>
    ''' Enables edit, delete and connect for domain credentials only when ConnectionsGrid has rows,
    ''' and does the same for forests with ForestGrid. The selection is not considered, so the edit
    ''' and delete handlers check SelectedRows again themselves.
    ''' </summary>
    Public Sub InvalidateEditItems()

        Try
            If ConnectionsGrid.Rows.Count > 0 Then
                editconnection.Enabled = True
                deleteconnection.Enabled = True
                ConnectButton.Enabled = True
            Else
                editconnection.Enabled = False
                deleteconnection.Enabled = False
                ConnectButton.Enabled = False
            End If
            If ForestGrid.Rows.Count > 0 Then
                editForest.Enabled = True
                DeleteForest.Enabled = True
                ConnectForestButton.Enabled = True
            Else
                editForest.Enabled = False
                DeleteForest.Enabled = False
                ConnectForestButton.Enabled = False
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "InvalidateEditItems")
        End Try

    End Sub

    ''' <summary>
    ''' Brings the panel for the selected tag to the front and sets the header texts. The app,
    ''' e-mail and SQL nodes show OK, because their settings are committed by the OK path. The
    ''' profile, enumeration, connection and forest nodes hide OK and show Close, because their
    ''' actions take effect at once. A tag that matches none of the constants changes nothing.
    ''' </summary>
    Private Sub trvSettings_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvSettings.AfterSelect

        Try
            If e.Node.Tag = APP_NODE Then
                EmptyPanel.BringToFront()
                EmptyDetailsLabel.Text = "Select a setting from the list of settings to configure."
                HeaderLabel.Text = "Welcome to NTFS Security Auditor configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = EMAIL_NODE Then
                EmailSettingsPanel.BringToFront()
                HeaderLabel.Text = "E-mail Settings"
                HeaderDescriptionLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
                MakeButtonChanges(True)

            ElseIf e.Node.Tag = PROFILE_NODE Then
                ProfileManagerPanel.BringToFront()
                HeaderLabel.Text = "User Connection Profiles"
                HeaderDescriptionLabel.Text = "NTFS Security Auditor can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
                ' Reloads the profile list each time this node is opened, so credentials changed
                ' elsewhere show up.
                statusupdater.StartProcess(Me, "Load", Nothing)
                MakeButtonChanges(False)
            ElseIf e.Node.Tag = ENUMERATION_NODE Then
                EnumerationPanel.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                ' Setting Checked raises optAD_CheckedChanged, so opening this node writes the mode
                ' back through SetEnumerationSetting. Any other mode value checks neither radio.
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    BrowserServiceRadioButton.Checked = True
                ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    ActiveDirectoryRadioButton.Checked = True
                End If
                MakeButtonChanges(False)
                ' Runs after the radio assignment, so it follows any enumeration mode write-back
                ' that the CheckedChanged handler just made.
                DatabaseHelper.InitializeEnumSettings()
            ElseIf e.Node.Tag = CONNECTION_NODE Then
                ' The domain grid is shown only for Active Directory enumeration.
                ' Otherwise the empty panel covers it with an explanation.
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    ' The tag check and texts below run in both cases, so the header stays correct
                    ' whichever panel is on top.
                    ConnectionManagerPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()
                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If

                HeaderLabel.Text = "Domain Credentials"
                HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
                MakeButtonChanges(False)
            ElseIf e.Node.Tag = SQL_NODE Then
                SqlPanel.BringToFront()
                HeaderLabel.Text = "Database Settings"
                HeaderDescriptionLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                ' Shows the stored back end. Checking the SQL radio raises
                ' optMDBDatabase_CheckedChanged, which enables the connection fields, since this
                ' node is already selected. An authentication mode that is neither of the two
                ' checks neither authentication radio.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    SqlDatabaseRadioButton.Checked = True
                    If ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication Then
                        WindowsAuthRadioButton.Checked = True
                    ElseIf ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication Then
                        SqlAuthRadioButton.Checked = True
                        ' Only under SQL authentication is the user combo reloaded, which keeps
                        ' the stored user selected.
                        LoadUserCreatedProfiles(SqlUserNameComboBox, ADConnectionManager.SQLServerUserName)
                    End If
                Else
                    AccessDatabaseRadioButton.Checked = True
                End If
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = FOREST_NODE Then
                ' The forest panel is brought forward before the mode test. For any mode other
                ' than Active Directory, the empty panel then covers it with an explanation.
                ForestPanel.BringToFront()
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    ForestPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()
                    EmptyDetailsLabel.Text = "This option is applicable for enumerating domains in a forest using Active Directory Service Interfaces."
                End If

                HeaderLabel.Text = "Domain Enumeration Manager"
                HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
                MakeButtonChanges(False)
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "trvSettings_AfterSelect")
        End Try

    End Sub

    ''' <summary>
    ''' Shows only the panel and header texts for the app, e-mail, profile and enumeration tags.
    ''' Unlike AfterSelect, it leaves the buttons and data untouched. Any other tag changes nothing.
    ''' </summary>
    Public Sub SetPanelDescription(ByVal strTag As String)
        Try
            If strTag = APP_NODE Then
                EmptyPanel.BringToFront()
                HeaderLabel.Text = "Welcome to NTFS Security Auditor configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf strTag = EMAIL_NODE Then
                EmailSettingsPanel.BringToFront()
                HeaderLabel.Text = "E-mail Settings"
                HeaderDescriptionLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."

            ElseIf strTag = PROFILE_NODE Then
                ProfileManagerPanel.BringToFront()
                HeaderLabel.Text = "User Connection Profiles"
                HeaderDescriptionLabel.Text = "NTFS Security Auditor can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
            ElseIf strTag = ENUMERATION_NODE Then
                EnumerationPanel.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "SetPanelDescription")
        End Try

    End Sub

    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean

        ' Starts as an empty array. The split below is only reached after '@' is known to be
        ' present, so at least two parts exist and MailAddressParts(1) is always valid there.
        Dim MailAddressParts() As String = New String(-1) {}
        Dim IsValidEmail As Boolean = False

        Try
            If Not String.IsNullOrEmpty(EmailAddress) Then
                EmailAddress = EmailAddress.Trim()

                'Check for the minimum condition to proceed validation
                If Not EmailAddress.Contains("@") Then
                    Exit Function
                End If

                'Email address must not start with '.'
                If EmailAddress.StartsWith(".") Then
                    Exit Function
                End If

                'Email address must not end with '.'
                If EmailAddress.EndsWith(".") Then
                    Exit Function
                End If

                'Email address must not contain '..'
                If EmailAddress.Contains("..") Then
                    Exit Function
                End If

                'Email address must not start with '@'
                If EmailAddress.StartsWith("@") Then
                    Exit Function
                End If

                'Email address must not end with '@'
                If EmailAddress.EndsWith("@") Then
                    Exit Function
                End If

                'Creating a Collection of Email Parts by separating email address with '@'
                MailAddressParts = EmailAddress.Split("@"c)

                'Email address must have only one '@'
                If MailAddressParts.GetUpperBound(0) > 1 Then
                    Exit Function
                End If

                'email must have '.' in the Domain part
                If Not MailAddressParts(1).Contains(".") Then
                    Exit Function
                End If

                'Domain name must not start with '-'
                If MailAddressParts(1).StartsWith("-") Then
                    Exit Function
                End If

                'UserName part must not end with '.'
                If MailAddressParts(0).EndsWith(".") Then
                    Exit Function
                End If

                'Valid email address,flag IsValidEmail as True
                IsValidEmail = True
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "IsValidMailAddress")
            'Exception in Email address validation, flag IsValidEmail as false
            IsValidEmail = False
        Finally
            IsValidMailAddress = IsValidEmail
        End Try

    End Function

    ''' <summary>
    ''' Works only on the profile node. The dialog's credential is stored first, and only when
    ''' storing succeeds is the name added to the list and its description written to
    ''' ProfileDetails.xml. The list is reloaded afterwards whatever the dialog result.
    ''' </summary>
    Private Sub AddProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddProfileButton.Click

        Dim frmObj As frmNewUserProfile
        Dim strProfilePath As String = String.Empty

        Try
            If trvSettings.SelectedNode.Tag = PROFILE_NODE Then

                frmObj = New frmNewUserProfile
                frmObj.ShowDialog()

                If frmObj.DialogResult = Windows.Forms.DialogResult.OK Then
                    If ProfileManagment.AddProfile(frmObj.txtUserName.Text, frmObj.txtPassword.Text) Then
                        AddItemToListView(frmObj.txtUserName.Text.Trim(), frmObj.txtDescription.Text.Trim())
                        ' The description file lives in the Settings folder. FindDescription and
                        ' RemoveProfileDetails build the same path.
                        strProfilePath = System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml")

                        If Not System.IO.Directory.Exists(mGlob.CurrentPath("Settings", True)) Then
                            ' The folder is created before CheckandCreateProfileSettings writes
                            ' the file, because WriteXml does not create missing directories.
                            MkDir(mGlob.CurrentPath("Settings", True))
                        End If
                        CheckandCreateProfileSettings(strProfilePath, frmObj.txtUserName.Text.Trim(), frmObj.txtDescription.Text.Trim())
                    End If
                End If

                statusupdater.StartProcess(Me, "Load", Nothing)
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "AddProfile_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Works only on the profile node and asks for confirmation. Only the first selected item is
    ''' removed, even when several are selected. The stored credential, its XML description row and
    ''' then the list item are deleted in that order, because the name is read from the item before
    ''' it goes.
    ''' </summary>
    Private Sub RemoveProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveProfile.Click
        Try
            If trvSettings.SelectedNode.Tag = PROFILE_NODE Then
                If lstProfiles.SelectedItems.Count > 0 Then
                    If MessageBox.Show("Are you sure you want to remove the selected user profile(s)?", "Remove Profile", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Pelvera.Office.Application.WindowsManagement.StoredCredential.Delete(lstProfiles.SelectedItems.Item(0).Text.ToString(), Pelvera.Office.Application.WindowsManagement.StoredCredentialType.GenericCredential)
                        RemoveProfileDetails(lstProfiles.SelectedItems.Item(0).Text.ToString(), System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml"))
                        lstProfiles.SelectedItems.Item(0).Remove()
                    End If
                End If

                ' Reloads the list after a removal or a cancelled confirmation, so the view
                ' matches the credential store.
                statusupdater.StartProcess(Me, "Load", Nothing)
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "RemoveProfile_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the profile list from the credential store and looks up each description in
    ''' ProfileDetails.xml, reading the file again for each profile. Progress goes to the status
    ''' updater. Afterwards, the first item is selected and Remove is enabled only when the list has
    ''' items.
    ''' </summary>
    Public Sub LoadExistingProfiles()

        Dim List As New List(Of String)
        Dim i As Integer = 0
        Dim ProfileCount As Integer = 0
        Dim Description As String

        Try
            lstProfiles.Items.Clear()
            List = ProfileManagment.GetProfiles()
            ProfileCount = List.Count
            statusupdater.OnProcessStatusUpdate("Loading profile.....")
            For Each Profile As String In List
                i = i + 1
                Description = String.Empty
                Description = FindDescription(Profile, System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml"))
                ' AddItemToListView skips a name that is already present, so a repeated name shows
                ' up once.
                AddItemToListView(Profile, Description)
                statusupdater.OnProcessStatusUpdate("Loading profile:" & Space(1) & Profile)
            Next

            If lstProfiles.Items.Count > 0 Then
                RemoveProfile.Enabled = True
                lstProfiles.Items.Item(0).Selected = True
            Else
                RemoveProfile.Enabled = False
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "LoadExistingProfiles")
        End Try

    End Sub

    ''' <summary>
    ''' Runs as the "SQLDB" status process. It checks or creates the required tables in the current
    ''' back end: the DataHandler's SQL check is used for SQL, while for Access the database path is
    ''' first pointed at the application path. The tables checked differ between back ends, and the
    ''' SQL branch also covers EvalSettings.
    ''' </summary>
    Public Sub InitializeSQLDB()

        Dim objdata As NTFSAuditorManager.DataHandler

        statusupdater.OnProcessStatusUpdate("Creating databases.....")
        objdata = New NTFSAuditorManager.DataHandler()

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            objdata.CheckSQLDBTables("DomainList")
            objdata.CheckSQLDBTables("DomainList")
            objdata.CheckSQLDBTables("Filter")
            objdata.CheckSQLDBTables("TempScheduleInfo")
            objdata.CheckSQLDBTables("EvalSettings")
            statusupdater.OnProcessStatusUpdate("Finishing database creation.....")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objdata.GStr_Path = mGlob.CurrentPath("", True)
            objdata.CheckDb("DomainList")
            objdata.CheckDb("Filter")
            objdata.CheckDb("TempScheduleInfo")
        End If

        statusupdater.OnProcessStatusUpdate("Checking evaluation status.....")

    End Sub


    ''' <summary>
    ''' The profile name is both the item's key and its text, so ContainsKey stops duplicates. The
    ''' item uses the "user" image key, and the description goes in as a sub-item.
    ''' </summary>
    Private Sub AddItemToListView(ByVal strprofilename As String, ByVal strdesc As String)

        Dim Item As New ListViewItem

        Try
            If Not String.IsNullOrEmpty(strprofilename) Then
                Item.Text = strprofilename
            End If

            If Not lstProfiles.Items.ContainsKey(Item.Text) Then
                lstProfiles.Items.Add(Item.Text, Item.Text, "user").SubItems.Add(strdesc)
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "AddItemToListView")

        End Try

    End Sub

    ''' <summary>
    ''' Creates the description file when it is missing by writing an empty DataSet named
    ''' NTFSAUDITORPROFILE, so CreateProfileXMLFile always has a file to read. That empty file reads
    ''' back with no tables, which takes the create-table branch below.
    ''' </summary>
    Private Sub CheckandCreateProfileSettings(ByVal strpath As String, ByVal strProfileName As String, ByVal strdescription As String)

        Dim ds As New DataSet("NTFSAUDITORPROFILE")

        Try
            If Not System.IO.File.Exists(strpath) Then
                ds.WriteXml(strpath)
            End If
            CreateProfileXMLFile(strpath, strProfileName, strdescription)

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "CheckandCreateProfileSettings")
        Finally
            ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends one row with the profile name and description to ProfileDetails.xml and rewrites the
    ''' whole file. On the first write, the "Profile Details" table and its two columns are created.
    ''' Later writes add to Tables(0) by column position, 0 for the name and 1 for the description.
    ''' A name that is already present is not checked, so repeats add more rows.
    ''' </summary>
    Private Sub CreateProfileXMLFile(ByVal strFilePath As String, ByVal strProfileName As String, ByVal strdescription As String)

        Dim ProfileSettingsDS As New DataSet("NTFSAUDITORPROFILE")
        Dim ProfileDetailsDT As DataTable
        Dim ProfileDetailsDR As DataRow

        Try
            ProfileSettingsDS.ReadXml(strFilePath)

            If ProfileSettingsDS.Tables.Count <= 0 Then
                ProfileDetailsDT = New DataTable("Profile Details")
                ProfileDetailsDT.Columns.Add("Profile Name")
                ProfileDetailsDT.Columns.Add("Description")

                ProfileDetailsDR = ProfileDetailsDT.NewRow

                ProfileDetailsDR(0) = strProfileName
                ProfileDetailsDR(1) = strdescription

                ProfileDetailsDT.Rows.Add(ProfileDetailsDR)
                ProfileDetailsDR = Nothing

                If Not ProfileSettingsDS.Tables.Contains(ProfileDetailsDT.TableName) Then
                    ProfileSettingsDS.Tables.Add(ProfileDetailsDT)
                End If
                ProfileDetailsDT = Nothing
            Else

                With ProfileSettingsDS.Tables(0)
                    ProfileDetailsDR = .NewRow()

                    ProfileDetailsDR(0) = strProfileName
                    ProfileDetailsDR(1) = strdescription

                    .Rows.Add(ProfileDetailsDR)
                    ProfileDetailsDR = Nothing
                End With

            End If

            ' AcceptChanges is called before WriteXml so the file holds plain current rows and no
            ' pending-change state.
            ProfileSettingsDS.AcceptChanges()
            ProfileSettingsDS.WriteXml(strFilePath)

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "CreateProfileXMLFile")
        Finally
            ProfileSettingsDS = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns the description of the first row whose Profile Name equals ProfileName. A missing
    ''' file, no tables, no match or a read error all return an empty string. The table must be
    ''' named "Profile Details", since a file with some other table makes the lookup fail and the
    ''' error is logged.
    ''' </summary>
    Public Function FindDescription(ByVal ProfileName As String, ByVal FilePath As String) As String

        Dim ProfileSettingFD As New DataSet("NTFSAUDITORPROFILE")
        Dim ListDR As DataRow()
        Dim DR As DataRow
        Dim ProfileDescription As String = String.Empty

        Try
            If System.IO.File.Exists(FilePath) Then

                ProfileSettingFD.ReadXml(FilePath)

                If ProfileSettingFD.Tables.Count > 0 Then

                    ' The name is put through DatabaseHelper.Quotes to form the literal in the
                    ' DataTable.Select filter. The brackets are needed because the column name
                    ' contains a space.
                    ListDR = ProfileSettingFD.Tables("Profile Details").Select("[Profile Name]=" & DatabaseHelper.Quotes(ProfileName))
                    For Each DR In ListDR
                        ProfileDescription = DR.Item("Description").ToString()
                        Exit For
                    Next
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "FindDescription")

        End Try

        Return ProfileDescription

    End Function

    ''' <summary>
    ''' Deletes every row whose Profile Name matches and rewrites the file, even when nothing
    ''' matched. The returned string is never filled, so it is always empty.
    ''' </summary>
    Public Function RemoveProfileDetails(ByVal ProfileName As String, ByVal FilePath As String) As String

        Dim ProfileSettingFD As New DataSet("NTFSAUDITORPROFILE")
        Dim ListDR As DataRow()
        Dim DR As DataRow
        Dim ProfileDescription As String = String.Empty

        Try
            If System.IO.File.Exists(FilePath) Then
                ProfileSettingFD.ReadXml(FilePath)

                If ProfileSettingFD.Tables.Count > 0 Then

                    ListDR = ProfileSettingFD.Tables("Profile Details").Select("[Profile Name]=" & DatabaseHelper.Quotes(ProfileName))
                    For Each DR In ListDR
                        ' The rows come from a Select array rather than the live Rows collection,
                        ' so removing them inside the loop does not disturb the iteration.
                        ProfileSettingFD.Tables("Profile Details").Rows.Remove(DR)
                        ProfileSettingFD.AcceptChanges()
                    Next
                    ProfileSettingFD.WriteXml(FilePath)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "RemoveProfileDetails")

        End Try

        Return ProfileDescription
    End Function

    ''' <summary>
    ''' Handles both enumeration radios. Browser Service wins when checked, otherwise Active
    ''' Directory. With neither radio checked the mode stays as it was, but SetEnumerationSetting
    ''' still persists it. The same handler also runs when AfterSelect sets Checked to show the
    ''' stored mode.
    ''' </summary>
    Private Sub optAD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActiveDirectoryRadioButton.CheckedChanged, BrowserServiceRadioButton.CheckedChanged

        Dim EnumerationString As String = String.Empty

        Try
            If BrowserServiceRadioButton.Checked Then
                ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
                EnumerationString = "Browser Service"
            ElseIf ActiveDirectoryRadioButton.Checked Then
                ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
                EnumerationString = "Active Directory"
            End If
            DatabaseHelper.SetEnumerationSetting()

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "optAD_CheckedChanged")
        End Try

    End Sub

    ''' <summary>
    ''' Works only on the connection node. Edit and delete act on the domain name in the first
    ''' selected row, and do nothing unless a row exists and is selected. The properties tag has no
    ''' action.
    ''' </summary>
    Private Sub ConMgrOptions_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ConnectionsToolStrip.ItemClicked
        Try
            If trvSettings.SelectedNode.Tag = CONNECTION_NODE Then
                If e.ClickedItem.Tag = NEW_CONNECTION Then
                    ADConnectionManager.MakeNewConnection(ConnectionsGrid)
                ElseIf e.ClickedItem.Tag = EDIT_CONNECTION Then
                    Dim strDCName As String
                    If ConnectionsGrid.Rows.Count > 0 AndAlso ConnectionsGrid.SelectedRows.Count > 0 Then
                        strDCName = ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString()
                        ADConnectionManager.EditExistingConnection(strDCName, ConnectionsGrid)
                    End If

                ElseIf e.ClickedItem.Tag = PROPERTIES Then

                ElseIf e.ClickedItem.Tag = DELETE_CONNECTION Then
                    Dim strDCName As String
                    If ConnectionsGrid.Rows.Count > 0 AndAlso ConnectionsGrid.SelectedRows.Count > 0 Then
                        strDCName = ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString()
                        ADConnectionManager.DeleteConnectionEntry(strDCName, ConnectionsGrid)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ConMgrOptions_ItemClicked")
        End Try
    End Sub

    Private Sub RefreshConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshConnectionsButton.Click

        Try
            ' Reloads the domain grid whichever node is selected. Cell painting then refreshes the
            ' button state.
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "RefreshConnection_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Works only on the connection node. It runs the "LDAPCONNECTION" status process against the
    ''' grid and then reloads the grid, so it shows the results.
    ''' </summary>
    Private Sub Connect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectButton.Click
        Try
            If trvSettings.SelectedNode.Tag = CONNECTION_NODE Then
                ADConnectionManager.ShowProcessStatus("LDAPCONNECTION", ConnectionsGrid)
                ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "Connect_Click")
        End Try
    End Sub

    Private Sub StatusUpdater_ProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessCancelEventArgs) Handles statusupdater.ProcessCancel

    End Sub

    ''' <summary>
    ''' Switches the progress display to marquee style, then dispatches on the name given to
    ''' StartProcess. Any name other than "Load" or "SQLDB" only changes the style.
    ''' </summary>
    Private Sub StatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart

        statusupdater.MarqueeStyle = True

        Select Case e.ProcessName
            Case "Load"
                LoadExistingProfiles()
            Case "SQLDB"
                InitializeSQLDB()
        End Select
    End Sub

    ''' <summary>
    ''' Every painted cell of the connection grid refreshes the button state. The cost is small, and
    ''' it keeps the buttons in step with rows the connection manager adds or removes.
    ''' </summary>
    Private Sub dgConnections_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ConnectionsGrid.CellPainting
        InvalidateEditItems()
    End Sub

    ''' <summary>
    ''' True shows OK and restores the Cancel caption. False hides OK and relabels Cancel as Close
    ''' for panels whose changes take effect at once.
    ''' </summary>
    Public Sub MakeButtonChanges(ByVal blnStatus As Boolean)
        Try
            If blnStatus = True Then
                OkButton.Text = "&OK"
                CancelButton.Text = "&Cancel"
                OkButton.Visible = True
            Else
                OkButton.Visible = False
                CancelButton.Text = "&Close"
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "MakeButtonChanges")
        End Try
    End Sub

    Private Sub chkShowTip_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub chkShowTip_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub

#End Region

#Region "Implemented For the TFS Item num 1834"

    ''' <summary>
    ''' Works only on the e-mail node. Leaving both fields empty stores the empty values and closes
    ''' with OK. A filled SMTP server needs a From address that passes IsValidMailAddress before
    ''' saving and closing. A From address with no SMTP server, or an invalid address, shows a
    ''' warning tip and keeps the dialog open. The values are stored as typed, without trimming.
    ''' </summary>
    Public Sub ValidateEmailSettings()
        Dim FromAddress As String = String.Empty
        Dim SMTPServerName As String = String.Empty

        Try

            If trvSettings.SelectedNode.Tag = EMAIL_NODE Then

                SMTPServerName = SmtpServerTextBox.Text
                FromAddress = FromAddressTextBox.Text

                'Optional Values
                If String.IsNullOrEmpty(SMTPServerName) AndAlso String.IsNullOrEmpty(FromAddress) Then
                    'If user not supplied with From username and SMTP server name, 
                    'we not looking for validation of From username and SMTP server name
                    DatabaseHelper.StoreConfigSettings(SMTPServerName, FromAddress)
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()

                ElseIf Not String.IsNullOrEmpty(SMTPServerName) Then

                    If Not String.IsNullOrEmpty(FromAddress) Then
                        If IsValidMailAddress(FromAddress) Then
                            DatabaseHelper.StoreConfigSettings(SMTPServerName, FromAddress)
                            Me.DialogResult = Windows.Forms.DialogResult.OK
                            Me.Close()
                        Else
                            DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter a valid From address in someone@example.com format.", FromAddressTextBox, "Invalid", ToolTipIcon.Warning)
                            DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter a valid From address in someone@example.com format.", FromAddressTextBox, "Invalid", ToolTipIcon.Warning)
                        End If
                    Else
                        DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter 'From' address.", FromAddressTextBox, "Invalid", ToolTipIcon.Warning)
                        DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter 'From' address.", FromAddressTextBox, "Invalid", ToolTipIcon.Warning)
                        FromAddressTextBox.Focus()
                    End If

                Else
                    DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter SMTP server name.", SmtpServerTextBox, "Invalid", ToolTipIcon.Warning)
                    DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter SMTP server name.", SmtpServerTextBox, "Invalid", ToolTipIcon.Warning)
                    SmtpServerTextBox.Focus()
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ValidateEmailSettings")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Works only on the SQL node and returns True only when settings are accepted and saved. SQL
    ''' authentication needs a server, a user and a password. Windows authentication needs only the
    ''' server. Both modes first check the server and then record the choice in SQLServerDetails.xml
    ''' and the shared ADConnectionManager state. The Access option saves without any server check.
    ''' Every failure shows a tip or logs, and returns False.
    ''' </summary>
    Public Function ValidateSQLSettings() As Boolean

        Dim SqlServerName As String = String.Empty
        Dim SqlServerUsername As String = String.Empty
        Dim SqlServerPassword As String = String.Empty
        Dim IsWindows As Boolean = False
        Dim SQLFilePath As String = String.Empty
        Dim SourceDBExists As Boolean = False

        Try
            'Checks whether Selected Node is SQL Node
            If trvSettings.SelectedNode.Tag = SQL_NODE Then

                SQLFilePath = System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")

                'Checks whether SQL Server option is selected or not
                If SqlDatabaseRadioButton.Checked Then

                    'If SQL server option is selected, Assign the SQL Server options selected by user
                    SqlServerName = SqlServerNameTextBox.Text.Trim()
                    SqlServerUsername = SqlUserNameComboBox.Text.Trim()
                    SqlServerPassword = SqlPasswordTextBox.Text.Trim()

                    If Not String.IsNullOrEmpty(SqlServerName) Then

                        If SqlAuthRadioButton.Checked Then

                            If Not String.IsNullOrEmpty(SqlServerUsername) Then

                                If Not String.IsNullOrEmpty(SqlServerPassword) Then

                                    'If authentication mode is SQL based, 

                                    IsWindows = False

                                    ' The database name has the machine name added, so a computer
                                    ' named PC1 checks "NTFSSecurityAuditor-PC1". The 1 requests
                                    ' SQL authentication, and the Windows branch below passes 0.
                                    If DatabaseHelper.CheckSQLExistence(SqlServerName, "NTFSSecurityAuditor-" & My.Computer.Name, 1, SqlServerUsername, SqlServerPassword) Then

                                        DatabaseHelper.CheckandCreateDatabaseSettings(SQLFilePath, "SQL", IsWindows, SqlServerName, SqlServerUsername, ADConnectionManager.EnumerationMode)

                                        ' The SQL user and password are saved as a stored
                                        ' credential. The password kept in shared state is then
                                        ' read back from that store, not from the text box.
                                        ProfileManagment.AddProfile(SqlServerUsername, SqlServerPassword)

                                        ADConnectionManager.SQLServerName = SqlServerName
                                        ADConnectionManager.SQLServerUserName = SqlServerUsername
                                        ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(SqlServerUsername)
                                        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication

                                        ' BackEndDatabase is set to SQL before the SQLDB process
                                        ' starts, so InitializeSQLDB takes its SQL branch.
                                        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                                        SourceDBExists = True

                                        Me.DialogResult = Windows.Forms.DialogResult.OK
                                        Me.Close()

                                        ' Runs after Close and starts InitializeSQLDB through the
                                        ' ProcessStart handler. Only this SQL authentication path
                                        ' starts it.
                                        statusupdater.StartProcess(Me, "SQLDB", Nothing)
                                    End If

                                Else
                                    DatabaseHelper.ShowTip(Me.MessageToolTip, "For SQL authentication, password should not be empty.", SqlPasswordTextBox, "Invalid", ToolTipIcon.Warning)
                                    DatabaseHelper.ShowTip(Me.MessageToolTip, "For SQL authentication, password should not be empty.", SqlPasswordTextBox, "Invalid", ToolTipIcon.Warning)
                                End If

                            Else 'no username given for SQL AUTHENTICATION
                                DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter user name.", SqlUserNameComboBox, "Invalid", ToolTipIcon.Warning)
                                DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter user name.", SqlUserNameComboBox, "Invalid", ToolTipIcon.Warning)
                            End If

                        Else 'windows auth is selected

                            IsWindows = True

                            ' The user name and password are passed as they stand, but this path
                            ' does not store them. Only the server name, the mode and the back end
                            ' are recorded.
                            If DatabaseHelper.CheckSQLExistence(SqlServerName, "NTFSSecurityAuditor-" & My.Computer.Name, 0, SqlServerUsername, SqlServerPassword) Then

                                DatabaseHelper.CheckandCreateDatabaseSettings(SQLFilePath, "SQL", IsWindows, SqlServerName, SqlServerUsername, ADConnectionManager.EnumerationMode)

                                ADConnectionManager.SQLServerName = SqlServerName
                                ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
                                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL

                                SourceDBExists = True
                                Me.DialogResult = Windows.Forms.DialogResult.OK
                                Me.Close()

                            End If

                        End If

                    Else
                        DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter SQL server name.", SqlServerNameTextBox, "Invalid", ToolTipIcon.Warning)
                        DatabaseHelper.ShowTip(Me.MessageToolTip, "Enter SQL server name.", SqlServerNameTextBox, "Invalid", ToolTipIcon.Warning)
                    End If

                Else 'if mdb option is selected

                    'If MDB option is selected, Assign the SQL Server options selected by user
                    SqlServerName = SqlServerNameTextBox.Text.Trim()
                    SqlServerUsername = SqlUserNameComboBox.Text.Trim()
                    SqlServerPassword = SqlPasswordTextBox.Text.Trim()

                    If WindowsAuthRadioButton.Checked Then
                        IsWindows = True
                    Else
                        IsWindows = False
                    End If

                    ' The current server and user fields are still written, along with the Access
                    ' type and the authentication radio, so the SQL details persist while Access
                    ' is in use.
                    DatabaseHelper.CheckandCreateDatabaseSettings(SQLFilePath, "MDB", IsWindows, SqlServerName, SqlServerUsername, ADConnectionManager.EnumerationMode)
                    ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    SourceDBExists = True
                    Me.Close()

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ValidateSQLSettings")
        End Try
        Return SourceDBExists
    End Function

    ''' <summary>
    ''' Runs only on the SQL node. Each IIf works as SqlDatabase AndAlso SqlAuth: with SQL Server
    ''' and SQL authentication both fields are enabled, with SQL Server and Windows authentication
    ''' they are disabled, and with Access the third argument is False, so they are disabled too.
    ''' </summary>
    Private Sub optSQLAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlAuthRadioButton.CheckedChanged
        Try
            If trvSettings.SelectedNode.Tag = SQL_NODE Then
                SqlUserNameComboBox.Enabled = IIf(SqlDatabaseRadioButton.Checked, SqlAuthRadioButton.Checked, SqlDatabaseRadioButton.Checked)
                SqlPasswordTextBox.Enabled = IIf(SqlDatabaseRadioButton.Checked, SqlAuthRadioButton.Checked, SqlDatabaseRadioButton.Checked)

            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "optSqlAuth_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Reads SQL connection details from the given XML file. Each row of "SQLProfile Details" that
    ''' has a non-empty server name overwrites the ByRef outputs, so the last such row wins. With no
    ''' file, no tables or no rows, the outputs keep their incoming values. The returned string is
    ''' always empty.
    ''' </summary>
    Public Function FindSQLServerDetails(ByVal strFilePath As String, ByRef strSQLServerName As String, ByRef IsWindows As Boolean, _
                                        ByRef strSQLUserName As String) As String
        Dim ListDR As DataRow()
        Dim DR As DataRow
        Dim SQLDescription As String = String.Empty

        Dim SQLSdS As New DataSet("SQLPROFILE")

        Try
            If System.IO.File.Exists(strFilePath) Then

                SQLSdS.ReadXml(strFilePath)

                If SQLSdS.Tables.Count > 0 Then

                    ListDR = SQLSdS.Tables("SQLProfile Details").Select("[SQLServerName]<>''")
                    For Each DR In ListDR
                        strSQLServerName = DR.Item("SQLServerName").ToString
                        ' The stored text is converted to Boolean, so "True" or "False" works. Any
                        ' other text throws, and the error is logged, leaving the user name from
                        ' that row unset.
                        IsWindows = DR.Item("SQLISWINDOWS").ToString
                        strSQLUserName = DR.Item("SQLUserName").ToString
                    Next
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "FindSQLServerDetails")

        End Try

        Return SQLDescription
    End Function

    ''' <summary>
    ''' Handles both database radios on the SQL node. It sets the enabled state of the SQL fields
    ''' the same way SetDataBaseOptions does, but never writes BackEndDatabase. Choosing Access
    ''' stops there. Choosing SQL restores the stored authentication radio and user only when the
    ''' stored back end is already SQL.
    ''' </summary>
    Private Sub optMDBDatabase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlDatabaseRadioButton.CheckedChanged, AccessDatabaseRadioButton.CheckedChanged
        Try
            If Not trvSettings Is Nothing Then
                If Not trvSettings.SelectedNode Is Nothing Then
                    If trvSettings.SelectedNode.Tag = SQL_NODE Then
                        SqlAuthRadioButton.Enabled = SqlDatabaseRadioButton.Checked
                        SqlServerNameTextBox.Enabled = SqlDatabaseRadioButton.Checked
                        WindowsAuthRadioButton.Enabled = SqlDatabaseRadioButton.Checked
                        SqlUserNameComboBox.Enabled = SqlDatabaseRadioButton.Checked
                        SqlPasswordTextBox.Enabled = SqlDatabaseRadioButton.Checked
                        If SqlAuthRadioButton.Checked Then
                            optSQLAuth_CheckedChanged(sender, e)
                        End If
                        If AccessDatabaseRadioButton.Checked Then
                            Exit Sub
                        End If
                        If SqlDatabaseRadioButton.Checked Then
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                If ADConnectionManager.CurrentAuthMode <> mGlob.AuthenticationMode.WindowsAuthentication Then
                                    SqlAuthRadioButton.Checked = True
                                    SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
                                Else
                                    WindowsAuthRadioButton.Checked = True
                                End If
                                optSQLAuth_CheckedChanged(sender, e)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "optMDBDatabase_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the combo with the stored profile names and makes sure strUserNameToFind is present,
    ''' adding it when it is missing, even when it is empty. That name is then selected.
    ''' FindStringExact ignores case, so with profiles alice and bob, "ALICE" selects alice, while
    ''' "carol" is added at index 2 and selected. Changing the selection raises
    ''' cboSQLUserName_SelectedIndexChanged, which fills the password.
    ''' </summary>
    Public Sub LoadUserCreatedProfiles(ByRef cboUserName As ComboBox, ByVal strUserNameToFind As String)

        Dim List As New List(Of String)
        Dim iTop As Integer = 0

        Try
            cboUserName.Items.Clear()
            List = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(List.ToArray)
            If cboUserName.Items.Count > 0 Then
                iTop = cboUserName.FindStringExact(strUserNameToFind)
                If iTop = -1 Then
                    cboUserName.Items.Add(strUserNameToFind)
                End If
            Else
                cboUserName.Items.Add(strUserNameToFind)
            End If

            If cboUserName.Items.Count > 0 Then
                Dim iTopItem As Integer = 0
                iTopItem = cboUserName.FindStringExact(strUserNameToFind)
                cboUserName.SelectedIndex = iTopItem
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "LoadExistingProfiles")
        End Try

    End Sub

    ''' <summary>
    ''' When the chosen user has a stored credential, its password goes into the password box, and
    ''' for an unknown user the box is cleared. Empty combo text leaves the password untouched.
    ''' </summary>
    Private Sub cboSQLUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlUserNameComboBox.SelectedIndexChanged
        Try
            If Not String.IsNullOrEmpty(SqlUserNameComboBox.Text) Then
                If ProfileManagment.IsProfileExists(SqlUserNameComboBox.Text) Then
                    SqlPasswordTextBox.Text = String.Empty
                    SqlPasswordTextBox.Text = ProfileManagment.GetPasswordForProfile(SqlUserNameComboBox.Text)
                Else
                    SqlPasswordTextBox.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "cboSQLUserName_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Writes SQLServerDetails.xml from the current controls with no server check. The type is SQL
    ''' unless Access is checked. The server name is recorded only when an authentication radio is
    ''' checked, and the user name only under SQL authentication.
    ''' </summary>
    Public Sub UpdateDatabaseSettings()

        Dim SQLUserName As String = String.Empty
        Dim SQLServerName As String = String.Empty
        Dim SQLFilePath As String = String.Empty
        Dim DBType As String = String.Empty
        Dim IsWindowsAuth As Boolean = False

        Try

            If AccessDatabaseRadioButton.Checked Then
                DBType = "MDB"
            Else
                DBType = "SQL"
            End If

            If SqlAuthRadioButton.Checked OrElse WindowsAuthRadioButton.Checked Then
                SQLServerName = SqlServerNameTextBox.Text.Trim
                If WindowsAuthRadioButton.Checked Then
                    IsWindowsAuth = True  'Windows Authentication Selected
                Else
                    IsWindowsAuth = False 'SQL Authentication Selected
                    SQLUserName = SqlUserNameComboBox.Text.Trim
                End If
            End If

            SQLFilePath = System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")

            DatabaseHelper.CheckandCreateDatabaseSettings(SQLFilePath, DBType, IsWindowsAuth, SQLServerName, SQLUserName, ADConnectionManager.EnumerationMode)
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "UpdateDatabaseSettings")
        End Try


    End Sub

    ''' <summary>
    ''' Works only on the forest node. The connection manager adds the new forest and updates
    ''' ForestGrid.
    ''' </summary>
    Private Sub newforest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newforest.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ADConnectionManager.MakeNewForestConnection(ForestGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "newforest_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Works only on the forest node and acts on the forestDCName cell of the first selected row.
    ''' It does nothing when the grid is empty or no row is selected.
    ''' </summary>
    Private Sub editForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editForest.Click
        Dim strDCName As String
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                If ForestGrid.Rows.Count > 0 AndAlso ForestGrid.SelectedRows.Count > 0 Then
                    strDCName = ForestGrid.SelectedRows(0).Cells("forestDCName").Value.ToString()
                    ADConnectionManager.EditExistingForestConnection(strDCName, ForestGrid)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "editForest_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same node, row and selection rules as editing, but deletes the forest entry chosen
    ''' by the selected row's forestDCName.
    ''' </summary>
    Private Sub DeleteForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteForest.Click
        Dim strDCName As String
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                If ForestGrid.Rows.Count > 0 AndAlso ForestGrid.SelectedRows.Count > 0 Then
                    strDCName = ForestGrid.SelectedRows(0).Cells("forestDCName").Value.ToString()
                    ADConnectionManager.DeleteForestConnectionEntry(strDCName, ForestGrid)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "DeleteForest_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the domain refresh, this reload happens only while the forest node is selected.
    ''' </summary>
    Private Sub RefreshForestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshForestButton.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ADConnectionManager.LoadExistingForestConnection(ForestGrid)
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Works only on the forest node. It runs the "LDAPFORESTCONNECTION" status process against
    ''' ForestGrid and then reloads the grid so it shows the results.
    ''' </summary>
    Private Sub ConnectForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectForestButton.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ADConnectionManager.ShowProcessStatus("LDAPFORESTCONNECTION", ForestGrid)
                ADConnectionManager.LoadExistingForestConnection(ForestGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ConnectForest_Click")
        End Try
    End Sub
End Class
End Namespace
