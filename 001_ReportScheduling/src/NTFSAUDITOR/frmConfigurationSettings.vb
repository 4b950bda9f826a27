' Drives a settings dialog whose tree on the left picks the panel shown on the right: e-mail,
' database backend, computer enumeration, stored user profiles, domain credentials and forest
' connections. Selecting a node in trvSettings_AfterSelect shows its panel and decides whether OK
' is offered. OK runs the e-mail and database validators; each acts only when its own node is
' selected, writes settings through DatabaseHelper and closes the dialog. Profile, enumeration,
' connection and forest actions take effect at once through ProfileManagment, StoredCredential and
' ADConnectionManager. ADConnectionManager's shared properties (backend, authentication mode,
' server and user names, enumeration mode) are read to fill the controls and written back on save.
' Longer work goes through a status updater whose ProcessStart handler loads profiles for "Load"
' and checks database tables for "SQLDB".
Option Explicit On
Imports System.IO
Imports Pelvera.Office.Application.WindowsManagement
Imports Pelvera.Office.Application.UI
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports ReportScheduling
Namespace NTFSAUDITOR
Partial Public Class frmConfigurationSettings


    ''' <summary>
    ''' Identifies this form in every WriteToLog call made from its Catch blocks, alongside the name
    ''' of the failing method.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFS Security AuditorNTFSAUDITOR-Main-frmConfigurationSettings"

#Region "Form Configuration Declarations"
    ''' <summary>
    ''' Tree node Tag values. Handlers compare TreeNode.Tag against these to tell which panel is
    ''' showing and whether an action applies, so each must equal the Tag given to its node.
    ''' </summary>
    Public Const APP_NODE As String = "ntfsauditnode"
    Public Const EMAIL_NODE As String = "emailnode"
    Public Const SQL_NODE As String = "sqlnode"
    Public Const CONNECTION_NODE As String = "connection"
    Public Const ENUMERATION_NODE As String = "enumeration"
    Public Const PROFILE_NODE As String = "profilemanager"

    ''' <summary>
    ''' Tag values of the connection toolbar items, matched against the clicked item's Tag in
    ''' ConnectionsToolStrip_ItemClicked.
    ''' </summary>
    Public Const NEW_CONNECTION As String = "newconnection"
    Public Const EDIT_CONNECTION As String = "editconnection"
    Public Const DELETE_CONNECTION As String = "deleteconnection"
    Public Const PROPERTIES As String = "properties"
    ''' <summary>
    ''' Tag of the forest node; every forest button handler checks that this node is selected before
    ''' acting.
    ''' </summary>
    Public Const FOREST_NODE As String = "forestnode"
    Public Const NEW_FOREST As String = "newforest"
    Public Const EDIT_FOREST As String = "editforest"
    Public Const DELETE_FOREST As String = "deleteforest"

    Private strEventId As String = String.Empty
    ''' <summary>
    ''' Key of the child node to select when the form loads; set it before the form is shown.
    ''' </summary>
    Private strToSelectNodeTag As String = String.Empty
    ''' <summary>
    ''' Load looks this value up with the TreeNodeCollection string indexer under the first root
    ''' node. That indexer matches a node's Name key, not its Tag, and an empty value selects the
    ''' root itself.
    ''' </summary>
    Public Property ToSelectNodeTag() As String
        Get
            Return strToSelectNodeTag
        End Get
        Set(ByVal value As String)
            strToSelectNodeTag = value
        End Set
    End Property

    Public Property EventId() As String
        Get
            Return strEventId
        End Get
        Set(ByVal value As String)
            strEventId = value
        End Set
    End Property

#End Region

#Region "Process Status Update"
    ''' <summary>
    ''' Raises ProcessStart when StartProcess is called, and the handler below dispatches on the
    ''' process name, so "Load" and "SQLDB" must be spelled the same at both ends. It also shows the
    ''' progress text posted while profiles load and databases are checked.
    ''' </summary>
    Private WithEvents statusupdater As New ProcessStatusUpdater(False)
#End Region

    ''' <summary>
    ''' Carries out the necessary actions when ok button is clicked in window.
    ''' 1. In case of Email node, validates the email settings and stores them.
    ''' 2. In case of SQL node, validates the sql settings and stores them.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Each validator checks the selected node first, so on any click at most one of them saves
        ' anything. ValidateEmailSettings closes the dialog itself and returns nothing, while
        ' ValidateSQLSettings reports success so the database options and evaluation state can be
        ' refreshed afterwards.
        Try

            'Validates whether Email setting in config setting is valid format or not. 

            ValidateEmailSettings()
            'Validates the SQL settings
            If ValidateSQLSettings() Then
                Dim blnStart As Boolean = False
                ' Runs after ValidateSQLSettings has written the settings file and updated
                ' ADConnectionManager, so the options passed on here reflect the newly chosen
                ' backend.
                SetDataBaseOptions()
                NTFSAuditorCommon.mGlob.CheckEval(False)
                ' The evaluation computer count is reloaded into the shared DatabaseHelper field
                ' only when the evaluation type is VssEvalTypeEval after the check above.
                If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                    DatabaseHelper.GetAppEvalComputerListCount(DatabaseHelper.giAppEvaluationComputerCount)
                End If

                If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                    blnStart = True
                    If Not blnStart Then
                        My.Forms.MainForm.Close()
                    End If
                End If

            End If
        Catch ex As Exception
            ' Err.Number and Err.Description hold the caught exception's details here, because
            ' Visual Basic fills the Err object when a Catch block is entered.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Aligns the database panel controls and ADConnectionManager.BackEndDatabase with the MDB/SQL
    ''' radio choice, then passes a view name to DatabaseHelper.SetConfigOptions. The control
    ''' syncing runs only while the SQL node is selected, but the view name is sent whenever the
    ''' tree exists.
    ''' </summary>
    Public Sub SetDataBaseOptions()
        Try
            If trvSettings IsNot Nothing Then
                If (trvSettings.SelectedNode IsNot Nothing) AndAlso (trvSettings.SelectedNode.Tag = SQL_NODE) Then
                    ' The server, user, password and both authentication choices are usable only
                    ' for the SQL backend; the call below narrows user and password further to SQL
                    ' authentication.
                    SqlAuthRadio.Enabled = SqlRadio.Checked
                    SqlServerNameTextBox.Enabled = SqlRadio.Checked
                    WindowsAuthRadio.Enabled = SqlRadio.Checked
                    SqlUserComboBox.Enabled = SqlRadio.Checked
                    SqlPasswordTextBox.Enabled = SqlRadio.Checked

                    If SqlAuthRadio.Checked Then
                        ' Called directly with throwaway arguments because the handler ignores
                        ' sender and e; it recomputes whether the user and password boxes are
                        ' enabled.
                        SqlAuthRadio_CheckedChanged(New Object, New EventArgs)
                    End If

                    If MdbRadio.Checked Then
                        ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB
                    Else
                        If SqlRadio.Checked Then
                            ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL

                            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                                ' Restores the authentication radio from the saved mode; for
                                ' anything other than Windows authentication it also puts the
                                ' saved user name back in the combo.
                                If ADConnectionManager.CurrentAuthMode <> NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                                    SqlAuthRadio.Checked = True
                                    SqlUserComboBox.Text = ADConnectionManager.SQLServerUserName
                                Else
                                    WindowsAuthRadio.Checked = True
                                End If
                                SqlAuthRadio_CheckedChanged(New Object, New EventArgs)
                            End If
                        End If
                    End If
                End If

                ' A checked MDB radio gives "MDB"; any other state, including SQL checked, gives
                ' "SQL".
                Dim viewName As String = String.Empty
                If MdbRadio.Checked = True Then
                    viewName = "MDB"
                Else
                    viewName = "SQL"
                End If

                DatabaseHelper.SetConfigOptions(viewName)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetDataBaseOptions")
        End Try
    End Sub

    ''' <summary>
    ''' Carries necessary actions when cancel button is clicked from the configuration settings window.
    ''' </summary>
    Private Sub CancelCommandButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelCommandButton.Click
        Try
            'Avoid processing possible validated changes on save changes in config settings on Cancel click
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Cancel_Button_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the Edit, Delete and Connect state whenever the form regains focus, so the
    ''' toolbar follows the current number of connection rows.
    ''' </summary>
    Private Sub frmConfigurationSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        InvalidateEditItems()
    End Sub

    Private Sub frmConfigurationSettings_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.CausesValidationChanged

    End Sub

    ''' <summary>
    ''' #Prepares the configuration settings window for the following,
    '''   1.Directory Server Connection
    '''   2.Computer Enumeration
    '''   3.Email Settings
    '''   4.Profile Manager
    '''   5.SQL Database Configuration
    ''' </summary>
    Private Sub frmConfigurationSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strDomainName As String = String.Empty
        Dim strEmailAddress As String = String.Empty

        Try
            ' Expanding first makes the child nodes visible before one of them is selected.
            trvSettings.ExpandAll()

            ' Setting SelectedNode raises AfterSelect. That shows the matching panel and sets the
            ' OK/Close buttons before the remaining controls are filled below.
            If String.IsNullOrEmpty(ToSelectNodeTag) Then
                trvSettings.SelectedNode = trvSettings.Nodes(0)
            Else
                ' Searches only the first root's direct children, by node key; a key that matches
                ' none yields Nothing and leaves no node selected.
                trvSettings.SelectedNode = trvSettings.Nodes(0).Nodes(ToSelectNodeTag)
            End If
            ' Both locals are filled by DatabaseHelper from the stored settings and then prefill
            ' the e-mail panel.
            DatabaseHelper.GetPreviousSettings(strDomainName, strEmailAddress)

            SmtpServerTextBox.Text = strDomainName
            FromAddressTextBox.Text = strEmailAddress
            ' Raises ProcessStart with "Load", which fills the profile list.
            statusupdater.StartProcess(Me, "Load", Nothing)
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
            ' Runs after the grid has been loaded, so the toolbar buttons reflect the loaded rows.
            InvalidateEditItems()
            DatabaseHelper.InitializeEnumSettings()
            DatabaseHelper.GetConfigOptions()
            ' Fills the SQL user combo with the stored profiles and selects the saved user, adding
            ' that name if no profile matches. The selection change can also fill the password
            ' through SqlUserComboBox_SelectedIndexChanged.
            LoadUserCreatedProfiles(SqlUserComboBox, ADConnectionManager.SQLServerUserName)
            SqlServerNameTextBox.Text = ADConnectionManager.SQLServerName
            ' Any saved mode other than Windows authentication is shown as SQL authentication.
            If ADConnectionManager.CurrentAuthMode <> NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                SqlAuthRadio.Checked = True
                SqlUserComboBox.Text = ADConnectionManager.SQLServerUserName
            Else
                WindowsAuthRadio.Checked = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConfigurationSettings_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Enables the connection Edit, Delete and Connect controls only when the grid has at least one
    ''' row. It is called on activation, after load and on every cell paint of the grid, so it keeps
    ''' up with rows that ADConnectionManager adds or removes.
    ''' </summary>
    Public Sub InvalidateEditItems()
        Try
            'Checks if any connection entries exists in the list, if found enable the ToolBar buttones Edit, Delete, Connect
            If ConnectionsGrid.Rows.Count > 0 Then
                editconnection.Enabled = True
                deleteconnection.Enabled = True
                ConnectButton.Enabled = True
            Else
                editconnection.Enabled = False
                deleteconnection.Enabled = False
                ConnectButton.Enabled = False

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")
        End Try

    End Sub

    ''' <summary>
    ''' Brings the respective panel to the front in the right pane based on the node selected in the left panel treeview.
    ''' </summary>
    Private Sub trvSettings_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvSettings.AfterSelect
        Try

            ' Nodes whose changes are saved through OK (root, e-mail, SQL) pass True to
            ' MakeButtonChanges. Nodes whose actions apply at once pass False, which hides OK and
            ' turns Cancel into Close.
            If e.Node.Tag = APP_NODE Then
                EmptyPanel.BringToFront()
                EmptyDetailsLabel.Text = "Select a setting from the list of settings to configure."
                HeaderLabel.Text = "Welcome to NTFS Security Auditor configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
                MakeButtonChanges(True)

            ElseIf (e.Node.Tag = EMAIL_NODE) Then
                EmailSettingsPanel.BringToFront()
                HeaderLabel.Text = "E-mail Settings"
                HeaderDescriptionLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
                MakeButtonChanges(True)

            ElseIf (e.Node.Tag = PROFILE_NODE) Then
                ProfileManagerPanel.BringToFront()
                HeaderLabel.Text = "User Connection Profiles"
                HeaderDescriptionLabel.Text = "NTFS Security Auditor can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
                ' Each visit to this node reloads the profile list through the "Load" process.
                statusupdater.StartProcess(Me, "Load", Nothing)
                MakeButtonChanges(False)

            ElseIf (e.Node.Tag = ENUMERATION_NODE) Then
                EnumerationPanel.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                ' Setting a radio here raises AdRadio_CheckedChanged, which writes the same
                ' enumeration mode back through DatabaseHelper.SetEnumerationSetting. A mode that
                ' is neither value leaves both radios as they were.
                If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService Then
                    NetBrowserRadio.Checked = True
                ElseIf ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
                    AdRadio.Checked = True
                End If
                MakeButtonChanges(False)
                DatabaseHelper.InitializeEnumSettings()

            ElseIf e.Node.Tag = CONNECTION_NODE Then
                ConnectionsPanel.BringToFront()
                HeaderLabel.Text = "Domain Credentials"
                HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
                MakeButtonChanges(False)

            ElseIf e.Node.Tag = SQL_NODE Then
                SqlPanel.BringToFront()
                HeaderLabel.Text = "Database Settings"
                HeaderDescriptionLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                ' Shows the saved backend. Setting either backend radio raises
                ' MdbRadio_CheckedChanged, which enables or disables the SQL controls to match.
                If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                    SqlRadio.Checked = True
                    If ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                        WindowsAuthRadio.Checked = True
                    ElseIf ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                        SqlAuthRadio.Checked = True
                        ' The user list is reloaded only for SQL authentication, and the saved
                        ' user is selected again.
                        LoadUserCreatedProfiles(SqlUserComboBox, ADConnectionManager.SQLServerUserName)
                    End If
                Else
                    MdbRadio.Checked = True
                End If
                MakeButtonChanges(True)

            ElseIf e.Node.Tag = FOREST_NODE Then
                ForestPanel.BringToFront()
                ' Forest management applies only with Active Directory enumeration. Otherwise the
                ' empty panel takes its place with an explanation, while the forest header text is
                ' still set below.
                If ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory Then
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
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvSettings_AfterSelect")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the panel and header text for four of the node tags, as trvSettings_AfterSelect does,
    ''' but changes no buttons and loads no data; any other tag leaves the display unchanged.
    ''' </summary>
    Public Sub SetPanelDescription(ByVal strTag As String)
        Try
            If strTag = APP_NODE Then
                EmptyPanel.BringToFront()
                HeaderLabel.Text = "Welcome to NTFS Security Auditor configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf (strTag = EMAIL_NODE) Then
                EmailSettingsPanel.BringToFront()
                HeaderLabel.Text = "E-mail Settings"
                HeaderDescriptionLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
            ElseIf (strTag = PROFILE_NODE) Then
                ProfileManagerPanel.BringToFront()
                HeaderLabel.Text = "User Connection Profiles"
                HeaderDescriptionLabel.Text = "NTFS Security Auditor can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
            ElseIf (strTag = ENUMERATION_NODE) Then
                EnumerationPanel.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPanelDescription")
        End Try
    End Sub

    ''' <summary>
    ''' Checks the validity of an e-mail address.
    ''' </summary>
    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean
        ' Stays False unless every check passes. Each Exit Function below still runs the Finally
        ' block, which returns this value.
        Dim blnEmailValid As Boolean = False
        Dim strEmailParts As String() = New String() {}
        Try
            ' Null or empty input skips all checks and returns False without logging.
            If Not String.IsNullOrEmpty(EmailAddress) Then
                EmailAddress = EmailAddress.Trim()
                If Not EmailAddress.Contains("@") Then
                    Exit Function
                End If

                If EmailAddress.StartsWith(".") Then
                    Exit Function
                End If

                If EmailAddress.EndsWith(".") Then
                    Exit Function
                End If

                If EmailAddress.Contains("..") Then
                    Exit Function
                End If

                If EmailAddress.StartsWith("@") Then
                    Exit Function
                End If

                If EmailAddress.EndsWith("@") Then
                    Exit Function
                End If

                strEmailParts = EmailAddress.Split(New Char() {"@"c})
                If strEmailParts.GetUpperBound(0) > 1 Then
                    Exit Function
                End If

                If Not strEmailParts(1).Contains(".") Then
                    Exit Function
                End If

                If strEmailParts(1).StartsWith("-") Then
                    Exit Function
                End If

                If strEmailParts(0).EndsWith(".") Then
                    Exit Function
                End If

                blnEmailValid = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidMailAddress")
            blnEmailValid = False
        Finally
            IsValidMailAddress = blnEmailValid
        End Try
    End Function

    ''' <summary>
    ''' #Adds a new profile to the stored credentials using the create new profile window
    ''' #Stores the profile name and description in the profile details file
    ''' </summary>
    Private Sub AddProfileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddProfileButton.Click
        Dim strProfileFilePath As String = String.Empty

        Try
            ' Guarded by the node tag because the button belongs to the profile panel. The
            ' dialog's text boxes are read after ShowDialog returns, so the same form instance is
            ' used throughout.
            If trvSettings.SelectedNode.Tag = PROFILE_NODE Then

                Dim objfrmNewUserProfile As New frmNewUserProfile
                objfrmNewUserProfile.ShowDialog()

                If objfrmNewUserProfile.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The credential is stored first. The list row and the description file are
                    ' written only when that succeeds, so a failed add leaves no description
                    ' entry.
                    Dim bProfileStatus As Boolean = ProfileManagment.AddProfile(objfrmNewUserProfile.txtUserName.Text, objfrmNewUserProfile.txtPassword.Text)

                    If bProfileStatus Then
                        AddItemToListView(objfrmNewUserProfile.txtUserName.Text.Trim(), objfrmNewUserProfile.txtDescription.Text.Trim())
                        ' Descriptions live in ProfileDetails.xml under the Settings folder,
                        ' separate from the stored credential, and the folder is created if
                        ' missing before the file is written.
                        strProfileFilePath = Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml")
                        If Not Directory.Exists(mGlob.CurrentPath("Settings", True)) Then
                            MkDir(mGlob.CurrentPath("Settings", True))
                        End If
                        CheckandCreateProfileSettings(strProfileFilePath, objfrmNewUserProfile.txtUserName.Text.Trim(), objfrmNewUserProfile.txtDescription.Text.Trim())
                    End If
                End If
                ' Reloads the list from the credential store whether or not a profile was added,
                ' which also resets the selection to the first profile.
                statusupdater.StartProcess(Me, "Load", Nothing)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddProfile_Click")
        End Try
    End Sub
    ''' <summary>
    ''' #Removes selected profile from the stored credentials.
    ''' #Removes the profile details (profile name and description) from the profile details file.
    ''' </summary>

    Private Sub RemoveProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveProfile.Click
        Dim strProfileFilePath As String = String.Empty

        Try
            If trvSettings.SelectedNode.Tag = PROFILE_NODE Then
                ' Works on the first selected item only, removing its stored credential, its
                ' description row and its list row in that order.
                If lstProfiles.SelectedItems.Count > 0 Then
                    If MessageBox.Show("Are you sure you want to remove the selected user profile(s)?", "Remove Profile", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                        ' The item's text is the profile name, used as the key of the generic
                        ' stored credential.
                        StoredCredential.Delete(lstProfiles.SelectedItems(0).Text.ToString(), StoredCredentialType.Generic)
                        strProfileFilePath = Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml")
                        RemoveProfileDetails(lstProfiles.SelectedItems(0).Text.ToString(), strProfileFilePath)
                        lstProfiles.SelectedItems(0).Remove()
                    End If
                End If
                ' Rebuilds the list from the credential store so it matches the profiles that
                ' remain.
                statusupdater.StartProcess(Me, "Load", Nothing)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveProfile_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Lists the stored profiles with their descriptions from the profile details file.
    ''' </summary>
    Public Sub LoadExistingProfiles()
        Dim iprofileCountCounter As Int32
        Dim alNTFSProfileslist As New List(Of String)()
        iprofileCountCounter = 0
        Dim totalProfileCount As Integer = 0
        Dim strProfileFilePath As String
        Try
            ' Clearing first means a reload repopulates every row rather than leaning on
            ' AddItemToListView's duplicate check.
            lstProfiles.Items.Clear()
            ' Profile names come from the credential store and descriptions from
            ' ProfileDetails.xml; a name with no description row gets an empty description.
            alNTFSProfileslist = ProfileManagment.GetProfiles()
            totalProfileCount = alNTFSProfileslist.Count

            statusupdater.OnProcessStatusUpdate("Loading profile.....")

            For Each alNTFSMemberName As String In alNTFSProfileslist

                iprofileCountCounter = iprofileCountCounter + 1
                Dim strDescriptionText As String = String.Empty

                strProfileFilePath = Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml")

                strDescriptionText = FindDescription(alNTFSMemberName, strProfileFilePath)
                AddItemToListView(alNTFSMemberName, strDescriptionText)
                ' Each name is reported to the status updater as it is added.
                statusupdater.OnProcessStatusUpdate("Loading profile:" & Space(1) & alNTFSMemberName)
            Next

            ' Remove is enabled only when there is something to remove, and the first profile is
            ' preselected so Remove has a target.
            If lstProfiles.Items.Count() > 0 Then
                RemoveProfile.Enabled = True
                lstProfiles.Items(0).Selected = True
            Else
                RemoveProfile.Enabled = False
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Runs from the "SQLDB" process started after SQL settings are saved. It passes each table
    ''' name to DataHandler for whichever backend ADConnectionManager now holds; the SQL branch also
    ''' covers EvalSettings, and the MDB branch first points the handler at the application's
    ''' current path. It has no Try block, so DataHandler errors propagate out of it.
    ''' </summary>
    Public Sub InitializeSQLDB()
        statusupdater.OnProcessStatusUpdate("Creating databases.....")

        Dim objDBInitializer As New DataHandler()
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
            objDBInitializer.CheckSQLDBTables("DomainList")
            objDBInitializer.CheckSQLDBTables("DomainList")
            objDBInitializer.CheckSQLDBTables("Filter")
            objDBInitializer.CheckSQLDBTables("TempScheduleInfo")
            objDBInitializer.CheckSQLDBTables("EvalSettings")
            statusupdater.OnProcessStatusUpdate("Finishing database creation.....")

        ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            objDBInitializer.GStr_Path = mGlob.CurrentPath("", True)
            objDBInitializer.CheckDb("DomainList")
            objDBInitializer.CheckDb("Filter")
            objDBInitializer.CheckDb("TempScheduleInfo")
        End If
        statusupdater.OnProcessStatusUpdate("Checking evaluation status.....")


    End Sub

    ''' <summary>
    ''' Uses the profile name as both item key and text, with the "user" image key, and puts the
    ''' description in the second column. A name already present as a key is skipped, so repeated
    ''' loads or adds never create duplicate rows.
    ''' </summary>
    Private Sub AddItemToListView(ByVal strItemName As String, ByVal strItemDescription As String)
        Dim objLVMemberNames As New ListViewItem
        Try
            If Not String.IsNullOrEmpty(strItemName) Then
                objLVMemberNames.Text = strItemName
            End If
            If Not lstProfiles.Items.ContainsKey(objLVMemberNames.Text) Then
                lstProfiles.Items.Add(objLVMemberNames.Text, objLVMemberNames.Text, "user").SubItems.Add(strItemDescription)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItemToListView")
        End Try
    End Sub

    ''' <summary>
    ''' Creates new profile file with the specified profile name and its associated description if not exists
    ''' </summary>
    Private Sub CheckandCreateProfileSettings(ByVal strFileName As String, ByVal strProfileName As String, ByVal strDescription As String)
        Dim objXMLDS As New DataSet("NTFSAUDITORPROFILE")
        Try
            ' Writing an empty data set first gives CreateProfileXMLFile a readable file. That
            ' file reads back with no tables, which sends CreateProfileXMLFile down its
            ' create-table branch.
            If Not File.Exists(strFileName) Then
                objXMLDS.WriteXml(strFileName)
            End If

            CreateProfileXMLFile(strFileName, strProfileName, strDescription)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateProfileSettings")
        Finally
            objXMLDS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds profile details (profile name and description) to the given .xml file.
    ''' </summary>
    Private Sub CreateProfileXMLFile(ByVal strFileName As String, ByVal strProfileName As String, ByVal strDescription As String)
        Dim objXMLDS As New DataSet("NTFSAUDITORPROFILE")
        Try
            objXMLDS.ReadXml(strFileName)
            ' No tables means a new file, so the "Profile Details" table with "Profile Name" and
            ' "Description" columns is built here. FindDescription and RemoveProfileDetails later
            ' select from it by those names.
            If objXMLDS.Tables.Count <= 0 Then
                Dim m_Usr_Tbl As New DataTable("Profile Details")
                m_Usr_Tbl.Columns.Add("Profile Name")
                m_Usr_Tbl.Columns.Add("Description")
                Dim drNewRow As DataRow
                drNewRow = m_Usr_Tbl.NewRow()
                drNewRow(0) = strProfileName
                drNewRow(1) = strDescription
                m_Usr_Tbl.Rows.Add(drNewRow)
                drNewRow = Nothing
                If Not objXMLDS.Tables.Contains(m_Usr_Tbl.TableName) Then
                    objXMLDS.Tables.Add(m_Usr_Tbl)
                End If
                m_Usr_Tbl = Nothing
            Else
                ' Otherwise the row goes into the first table by column position (0 is the name, 1
                ' the description); no check is made for an existing row with the same name.
                Dim drNewRow As DataRow
                drNewRow = objXMLDS.Tables(0).NewRow
                drNewRow(0) = strProfileName
                drNewRow(1) = strDescription
                objXMLDS.Tables(0).Rows.Add(drNewRow)
                drNewRow = Nothing
            End If
            ' Changes are accepted before writing, and WriteXml replaces the file with the full
            ' data set.
            objXMLDS.AcceptChanges()
            objXMLDS.WriteXml(strFileName)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateProfileXMLFile")
        Finally
            objXMLDS = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns the description from the first row whose "Profile Name" equals the given name, using
    ''' a filter built with mGlob.Quotes. It returns an empty string when the file is missing, holds
    ''' no tables or has no matching row. If tables exist but none is named "Profile Details", the
    ''' lookup yields Nothing and the resulting error is logged, still returning empty.
    ''' </summary>
    Public Function FindDescription(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim dsAllProfiles As New DataSet("NTFSAUDITORPROFILE")
        FindDescription = String.Empty
        Dim SelProfileDetailsRows() As DataRow
        Dim ProfileDetailsRow As DataRow
        Try

            If File.Exists(FilePath) Then
                dsAllProfiles.ReadXml(FilePath)
                If dsAllProfiles.Tables.Count > 0 Then
                    SelProfileDetailsRows = dsAllProfiles.Tables("Profile Details").Select("[Profile Name]=" & NTFSAuditorCommon.mGlob.Quotes(ProfileName))

                    For Each ProfileDetailsRow In SelProfileDetailsRows
                        FindDescription = ProfileDetailsRow("Description").ToString
                        Exit For
                    Next

                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDescription")
        End Try
        Return FindDescription
    End Function

    ''' <summary>
    ''' Deletes every row matching the name, then rewrites the file even when nothing matched; the
    ''' return value is always an empty string.
    ''' </summary>
    Public Function RemoveProfileDetails(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim dsAllProfiles As New DataSet("NTFSAUDITORPROFILE")
        RemoveProfileDetails = String.Empty
        Dim SelProfileDetailsRows() As DataRow
        Dim ProfileDetailsRow As DataRow
        Try

            If File.Exists(FilePath) Then
                dsAllProfiles.ReadXml(FilePath)
                If dsAllProfiles.Tables.Count > 0 Then
                    SelProfileDetailsRows = dsAllProfiles.Tables("Profile Details").Select("[Profile Name]=" & NTFSAuditorCommon.mGlob.Quotes(ProfileName))

                    ' Select returns a separate array, so removing rows from the table inside this
                    ' loop does not disturb the iteration.
                    For Each ProfileDetailsRow In SelProfileDetailsRows

                        dsAllProfiles.Tables("Profile Details").Rows.Remove(ProfileDetailsRow)
                        dsAllProfiles.AcceptChanges()
                    Next
                    dsAllProfiles.WriteXml(FilePath)
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveProfileDetails")
        End Try
        Return RemoveProfileDetails
    End Function
    ''' <summary>
    ''' Monitors the Browser service and Active Directory options in the Enumeration settings of the window
    ''' and stores the selected computer enumeration mode.
    ''' </summary>
    Private Sub AdRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetBrowserRadio.CheckedChanged, AdRadio.CheckedChanged
        Dim strEnumerationMode As String = String.Empty
        Try
            'Option boxes to either enumerate from browser or from AD
            If NetBrowserRadio.Checked = True Then
                ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.BrowserService
                strEnumerationMode = "Browser Service"
                ConnectionsPanel.Enabled = True
            ElseIf AdRadio.Checked = True Then
                ADConnectionManager.EnumerationMode = NTFSAuditorCommon.mGlob.ServerEnumeration.ActiveDirectory
                strEnumerationMode = "Active Directory"
                ConnectionsPanel.Enabled = True
            End If

            DatabaseHelper.SetEnumerationSetting()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optAD_CheckedChanged")
        End Try

    End Sub

    Private Sub ConnectionsToolStrip_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ConnectionsToolStrip.ItemClicked
        Try

            ' Dispatches on the clicked item's Tag. Edit and delete need a selected row and pass
            ' its "DomainName" cell to ADConnectionManager together with the grid.
            If trvSettings.SelectedNode.Tag = CONNECTION_NODE Then
                If e.ClickedItem.Tag = NEW_CONNECTION Then
                    ADConnectionManager.MakeNewConnection(ConnectionsGrid)
                ElseIf e.ClickedItem.Tag = EDIT_CONNECTION Then
                    If ConnectionsGrid.Rows.Count > 0 Then
                        If ConnectionsGrid.SelectedRows.Count > 0 Then
                            Dim strDomainName As String = String.Empty
                            strDomainName = ConnectionsGrid.SelectedRows.Item(0).Cells("DomainName").Value.ToString()
                            ADConnectionManager.EditExistingConnection(strDomainName, ConnectionsGrid)
                        End If
                    End If
                ElseIf e.ClickedItem.Tag = PROPERTIES Then
                ElseIf e.ClickedItem.Tag = DELETE_CONNECTION Then
                    If ConnectionsGrid.Rows.Count > 0 Then
                        If ConnectionsGrid.SelectedRows.Count > 0 Then
                            Dim strDomainName As String = String.Empty
                            strDomainName = ConnectionsGrid.SelectedRows.Item(0).Cells("DomainName").Value.ToString()
                            ADConnectionManager.DeleteConnectionEntry(strDomainName, ConnectionsGrid)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConMgrOptions_ItemClicked")
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the grid containing list of connection profiles. Refreshing doesn't enumerate the directory services
    ''' again. It only refreshes the alternate credentials list.
    ''' </summary>

    Private Sub RefreshConnectionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshConnectionsButton.Click
        Try
            ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Connects to the domains with the alternate credentials and reloads the connections grid.
    ''' </summary>

    Private Sub ConnectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectButton.Click
        Try
            If trvSettings.SelectedNode.Tag = CONNECTION_NODE Then
                ' Runs the "LDAPCONNECTION" process against the grid, then reloads the grid from
                ' the stored connections.
                ADConnectionManager.ShowProcessStatus("LDAPCONNECTION", ConnectionsGrid)
                ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Connect_Click")
        End Try
    End Sub

    Private Sub statusupdater_ProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessCancelEventArgs) Handles statusupdater.ProcessCancel

    End Sub

    Private Sub statusupdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart
        ' Every process uses marquee style. "Load" rebuilds the profile list, "SQLDB" checks
        ' database tables, and any other name does nothing further.
        statusupdater.MarqueeStyle = True
        Select Case e.ProcessName
            Case "Load"
                LoadExistingProfiles()
            Case "SQLDB"
                InitializeSQLDB()
        End Select
    End Sub

    Private Sub ConnectionsGrid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ConnectionsGrid.CellPainting
        ' Recomputes the toolbar state whenever the grid repaints a cell, which keeps it in step
        ' with any change in row count.
        InvalidateEditItems()
    End Sub

    ''' <summary>
    ''' True shows OK alongside Cancel. False hides OK and relabels Cancel as Close, for panels
    ''' where nothing waits to be saved; the ampersand marks the Alt-key mnemonic.
    ''' </summary>
    Public Sub MakeButtonChanges(ByVal blnStatus As Boolean)
        Try
            If blnStatus = True Then
                OkButton.Text = "&OK"
                CancelCommandButton.Text = "&Cancel"
                OkButton.Visible = True
            Else
                OkButton.Visible = False
                CancelCommandButton.Text = "&Close"
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeButtonChanges")
        End Try
    End Sub

    ''' <summary>
    ''' Validates the Email settings in the config settings window.
    ''' </summary>
    Public Sub ValidateEmailSettings()
        Dim strHostName As String = String.Empty
        Dim strEMailAddress As String = String.Empty

        Try
            ' Acts only when the e-mail node is selected. It reports nothing back and instead
            ' closes the dialog with OK itself once settings are stored.
            If trvSettings.SelectedNode.Tag = EMAIL_NODE Then
                strHostName = SmtpServerTextBox.Text
                strEMailAddress = FromAddressTextBox.Text

                ' Both fields empty clears the saved settings and closes the dialog; filling one
                ' field without the other is refused below.
                If String.IsNullOrEmpty(strHostName) AndAlso String.IsNullOrEmpty(strEMailAddress) Then
                    DatabaseHelper.StoreConfigSettings(strHostName, strEMailAddress)
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                    Exit Sub
                End If


                ' Checks run in this order: SMTP server present, From address present, address
                ' format. Each failure shows a balloon tip on the offending box and leaves the
                ' dialog open.
                If Not String.IsNullOrEmpty(strHostName) Then
                    If Not String.IsNullOrEmpty(strEMailAddress) Then
                        If IsValidMailAddress(strEMailAddress) Then
                            DatabaseHelper.StoreConfigSettings(strHostName, strEMailAddress)
                            Me.DialogResult = Windows.Forms.DialogResult.OK
                            Me.Close()
                        Else
                            DatabaseHelper.ShowTip(BalloonToolTip, "Enter a valid From address in someone@example.com format.", FromAddressTextBox, "Invalid", ToolTipIcon.Warning)
                            DatabaseHelper.ShowTip(BalloonToolTip, "Enter a valid From address in someone@example.com format.", FromAddressTextBox, "Invalid", ToolTipIcon.Warning)
                        End If
                    Else
                        DatabaseHelper.ShowTip(BalloonToolTip, "Enter 'From' address.", FromAddressTextBox, "Invalid", ToolTipIcon.Warning)
                        DatabaseHelper.ShowTip(BalloonToolTip, "Enter 'From' address.", FromAddressTextBox, "Invalid", ToolTipIcon.Warning)
                        FromAddressTextBox.Focus()
                    End If
                Else
                    DatabaseHelper.ShowTip(BalloonToolTip, "Enter SMTP server name.", SmtpServerTextBox, "Invalid", ToolTipIcon.Warning)
                    DatabaseHelper.ShowTip(BalloonToolTip, "Enter SMTP server name.", SmtpServerTextBox, "Invalid", ToolTipIcon.Warning)
                    SmtpServerTextBox.Focus()
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateEmailSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Validates SQL Server settings in the config settings window. 
    ''' </summary>
    ''' <returns>True or False based it validates</returns>
    Public Function ValidateSQLSettings() As Boolean
        Dim strServerName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim blnIsWindows As Boolean = False
        Dim blnSQLAuthMode As Boolean = False
        Dim strTo As String = String.Empty
        Dim strFileName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim bProfileStatus As Boolean = False
        Try
            ' The result stays False (the default of the function's name) unless the SQL node is
            ' selected and the chosen backend is saved.
            If trvSettings.SelectedNode.Tag = SQL_NODE Then

                ' Both the SQL and MDB paths write the backend choice, the SQL fields and the
                ' current enumeration mode into SQLServerDetails.xml under the Settings folder.
                strFileName = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")

                If SqlRadio.Checked = True Then

                    strServerName = SqlServerNameTextBox.Text.Trim()
                    strUserName = SqlUserComboBox.Text.Trim()
                    strPassword = SqlPasswordTextBox.Text.Trim()
                    ' For the SQL backend the server name is required; SQL authentication also
                    ' requires a user and password, while Windows authentication uses neither.
                    If Not String.IsNullOrEmpty(strServerName) Then
                        If SqlAuthRadio.Checked Then
                            If Not String.IsNullOrEmpty(strUserName) Then
                                If Not String.IsNullOrEmpty(strPassword) Then
                                    blnIsWindows = False
                                    ' The existence check uses a database name built from a fixed
                                    ' prefix and this computer's name, with mode flag 1 for SQL
                                    ' authentication and 0 for Windows. If it fails, nothing is
                                    ' saved, the dialog stays open and False is returned.
                                    If DatabaseHelper.CheckSQLExistence(strServerName, "NTFSSecurityAuditor-" & My.Computer.Name, 1, strUserName, strPassword) Then
                                        DatabaseHelper.CheckandCreateDatabaseSettings(strFileName, "SQL", blnIsWindows, strServerName, strUserName, ADConnectionManager.EnumerationMode)
                                        ' The credentials are kept as a stored profile, and the
                                        ' password held in ADConnectionManager is read back from
                                        ' that profile rather than taken from the box.
                                        ProfileManagment.AddProfile(strUserName, strPassword)
                                        ADConnectionManager.SQLServerName = strServerName
                                        ADConnectionManager.SQLServerUserName = strUserName
                                        ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                                        ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication
                                        ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL
                                        ValidateSQLSettings = True
                                        Me.DialogResult = Windows.Forms.DialogResult.OK
                                        Me.Close()
                                        ' The table checks start through the "SQLDB" process after
                                        ' the dialog has been closed.
                                        statusupdater.StartProcess(Me, "SQLDB", Nothing)
                                    End If
                                Else
                                    DatabaseHelper.ShowTip(BalloonToolTip, "For SQL authentication, password should not be empty.", SqlPasswordTextBox, "Invalid", ToolTipIcon.Warning)
                                    DatabaseHelper.ShowTip(BalloonToolTip, "For SQL authentication, password should not be empty.", SqlPasswordTextBox, "Invalid", ToolTipIcon.Warning)

                                End If
                            Else
                                DatabaseHelper.ShowTip(BalloonToolTip, "Enter user name.", SqlUserComboBox, "Invalid", ToolTipIcon.Warning)
                                DatabaseHelper.ShowTip(BalloonToolTip, "Enter user name.", SqlUserComboBox, "Invalid", ToolTipIcon.Warning)
                            End If
                        Else
                            blnIsWindows = True
                            If DatabaseHelper.CheckSQLExistence(strServerName, "NTFSSecurityAuditor-" & My.Computer.Name, 0, strUserName, strPassword) Then
                                ' Windows authentication puts no user name or password into
                                ' ADConnectionManager; only the server, mode and backend change.
                                DatabaseHelper.CheckandCreateDatabaseSettings(strFileName, "SQL", blnIsWindows, strServerName, strUserName, ADConnectionManager.EnumerationMode)
                                ADConnectionManager.SQLServerName = strServerName
                                ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication
                                ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL
                                ValidateSQLSettings = True
                                Me.DialogResult = Windows.Forms.DialogResult.OK
                                Me.Close()
                            End If

                        End If
                    Else
                        DatabaseHelper.ShowTip(BalloonToolTip, "Enter SQL server name.", SqlServerNameTextBox, "Invalid", ToolTipIcon.Warning)
                        DatabaseHelper.ShowTip(BalloonToolTip, "Enter SQL server name.", SqlServerNameTextBox, "Invalid", ToolTipIcon.Warning)
                    End If
                Else
                    ' The MDB backend gets no connection test; the SQL fields are still written to
                    ' the file exactly as they stand.
                    strServerName = SqlServerNameTextBox.Text.Trim()
                    strUserName = SqlUserComboBox.Text.Trim()
                    strPassword = SqlPasswordTextBox.Text.Trim()
                    If WindowsAuthRadio.Checked Then
                        blnIsWindows = True
                    Else
                        blnIsWindows = False
                    End If
                    DatabaseHelper.CheckandCreateDatabaseSettings(strFileName, "MDB", blnIsWindows, strServerName, strUserName, ADConnectionManager.EnumerationMode)
                    ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    ValidateSQLSettings = True
                    Me.Close()

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateSQLSettings")
        End Try
        Return ValidateSQLSettings
    End Function

    Private Sub SqlAuthRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlAuthRadio.CheckedChanged
        Try
            If trvSettings.SelectedNode.Tag = SQL_NODE Then
                ' IIf gives SqlAuthRadio.Checked when the SQL backend is chosen and False
                ' otherwise. So SQL backend with SQL authentication gives True, SQL with Windows
                ' authentication gives False, and MDB gives False.
                SqlUserComboBox.Enabled = IIf(SqlRadio.Checked, SqlAuthRadio.Checked, SqlRadio.Checked)
                SqlPasswordTextBox.Enabled = IIf(SqlRadio.Checked, SqlAuthRadio.Checked, SqlRadio.Checked)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optSqlAuth_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the given file's "SQLProfile Details" table and hands back server, authentication flag
    ''' and user through the ByRef arguments; the function's own return value is always empty.
    ''' </summary>
    Public Function FindSQLServerDetails(ByVal strFilePath As String, ByRef strSQLServerName As String, ByRef IsWindows As Boolean, ByRef strSQLUserName As String) As String
        Dim SelSQLProfileRows() As DataRow
        Dim SQLProfileRow As DataRow
        FindSQLServerDetails = String.Empty
        Dim dsSQLProfiles As Data.DataSet = New DataSet("SQLPROFILE")
        Try
            If File.Exists(strFilePath) Then
                dsSQLProfiles.ReadXml(strFilePath)
                If dsSQLProfiles.Tables.Count > 0 Then
                    ' Only rows with a non-empty server name are taken. Each one overwrites the
                    ' outputs, so the last such row wins, and with none the ByRef arguments keep
                    ' the caller's values.
                    SelSQLProfileRows = dsSQLProfiles.Tables("SQLProfile Details").Select("[SQLServerName]<>''")
                    For Each SQLProfileRow In SelSQLProfileRows

                        strSQLServerName = SQLProfileRow("SQLServerName").ToString
                        ' The SQLISWINDOWS text is converted to Boolean. Text that does not
                        ' convert raises an error that is logged, leaving the outputs as far as
                        ' they had been set.
                        IsWindows = CType(SQLProfileRow("SQLISWINDOWS").ToString, Boolean)
                        strSQLUserName = SQLProfileRow("SQLUserName").ToString

                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindSQLServerDetails")
        End Try
        Return FindSQLServerDetails
    End Function

    ''' <summary>
    ''' Handles both backend radios, so switching raises it twice. It reloads the config options,
    ''' then, on the SQL node, enables the server, user, password and authentication controls only
    ''' for the SQL backend.
    ''' </summary>
    Private Sub MdbRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MdbRadio.CheckedChanged, SqlRadio.CheckedChanged
        Try
            If Not (trvSettings Is Nothing) Then
                DatabaseHelper.GetConfigOptions()
                If (trvSettings.SelectedNode IsNot Nothing) AndAlso (trvSettings.SelectedNode.Tag = SQL_NODE) Then
                    SqlAuthRadio.Enabled = SqlRadio.Checked
                    SqlServerNameTextBox.Enabled = SqlRadio.Checked
                    WindowsAuthRadio.Enabled = SqlRadio.Checked
                    SqlUserComboBox.Enabled = SqlRadio.Checked
                    SqlPasswordTextBox.Enabled = SqlRadio.Checked

                    If SqlAuthRadio.Checked Then
                        SqlAuthRadio_CheckedChanged(sender, e)
                    End If

                    ' Choosing MDB stops after the SQL controls are disabled. Choosing SQL
                    ' restores the saved authentication radio and user only when the saved backend
                    ' is already SQL.
                    If (MdbRadio.Checked) Then

                        Exit Sub
                    Else
                        If (SqlRadio.Checked) Then

                            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.SQL Then
                                If ADConnectionManager.CurrentAuthMode <> NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                                    SqlAuthRadio.Checked = True
                                    SqlUserComboBox.Text = ADConnectionManager.SQLServerUserName
                                Else
                                    WindowsAuthRadio.Checked = True
                                End If
                                SqlAuthRadio_CheckedChanged(sender, e)
                            End If
                        End If

                    End If

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optMDBDatabase_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Loads profile names into the given combo box.
    ''' </summary>
    Public Sub LoadUserCreatedProfiles(ByRef cboUserName As ComboBox, ByVal strUserNameToFind As String)
        Dim iProfileCount As Integer
        Dim alNTFSProfileslist As New List(Of String)()
        iProfileCount = 0
        Try
            cboUserName.Items.Clear()
            alNTFSProfileslist = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(alNTFSProfileslist.ToArray())
            If cboUserName.Items.Count > 0 Then
                ' The wanted name is added when no profile matches it, so it can always be
                ' selected. For example, profiles "sa" and "report" with wanted name "dbuser" give
                ' three items, and index 2 is selected.
                iProfileCount = cboUserName.FindStringExact(strUserNameToFind)
                If iProfileCount = -1 Then
                    cboUserName.Items.Add(strUserNameToFind)
                End If
            Else
                cboUserName.Items.Add(strUserNameToFind)
            End If
            ' The count is never zero here, because one of the branches above adds the wanted name
            ' whenever it is not found.
            If cboUserName.Items.Count > 0 Then
                Dim itemNumber As Integer = 0
                itemNumber = cboUserName.FindStringExact(strUserNameToFind)
                cboUserName.SelectedIndex = itemNumber
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadUserCreatedProfiles")
        End Try
    End Sub

    Private Sub SqlUserComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlUserComboBox.SelectedIndexChanged
        Try
            ' Fills the password from the stored profile when the chosen user has one and clears
            ' it otherwise; an empty user text leaves the password box as it was.
            If Not String.IsNullOrEmpty(SqlUserComboBox.Text) Then
                If ProfileManagment.IsProfileExists(SqlUserComboBox.Text) Then

                    SqlPasswordTextBox.Text = String.Empty
                    SqlPasswordTextBox.Text = ProfileManagment.GetPasswordForProfile(SqlUserComboBox.Text)
                Else
                    SqlPasswordTextBox.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboSQLUserName_SelectedIndexChanged")
        End Try
    End Sub

    Public Sub UpdateDatabaseSettings()
        Dim strViewName As String = String.Empty
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim strFileName As String = String.Empty
        Dim blnIsWindows As Boolean = False
        Try

            ' A checked MDB radio gives view name "MDB"; otherwise "SQL".
            If MdbRadio.Checked = True Then
                strViewName = "MDB"
            Else
                strViewName = "SQL"
            End If
            ' This writes the same settings file as ValidateSQLSettings, but without testing the
            ' connection. The server name is written under either authentication and the user name
            ' only under SQL Server authentication; otherwise they are written as empty strings.
            If SqlAuthRadio.Checked = True OrElse WindowsAuthRadio.Checked Then
                strSQLServerName = SqlServerNameTextBox.Text.Trim()
                If WindowsAuthRadio.Checked Then
                    blnIsWindows = True
                Else
                    blnIsWindows = False
                    strSQLUserName = SqlUserComboBox.Text.Trim()
                End If
            End If

            ' Uses the same file and DatabaseHelper call as ValidateSQLSettings, with the current
            ' enumeration mode written alongside.
            strFileName = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
            DatabaseHelper.CheckandCreateDatabaseSettings(strFileName, strViewName, blnIsWindows, strSQLServerName, strSQLUserName, ADConnectionManager.EnumerationMode)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateDatabaseSettings")
        End Try

    End Sub
    ''' <summary>
    ''' Adds a forest through ADConnectionManager into ForestGrid; like the other forest buttons, it
    ''' does nothing unless the forest node is selected.
    ''' </summary>
    Private Sub newforest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newforest.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ADConnectionManager.MakeNewForestConnection(ForestGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "newforest_Click")
        End Try
    End Sub
    Private Sub editForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editForest.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                If ForestGrid.Rows.Count > 0 AndAlso ForestGrid.SelectedRows.Count > 0 Then
                    Dim DCName As String = String.Empty
                    ' Edit and delete identify the forest by the selected row's "forestDCName"
                    ' cell, and both need at least one selected row.
                    DCName = ForestGrid.SelectedRows.Item(0).Cells("forestDCName").Value.ToString
                    ADConnectionManager.EditExistingForestConnection(DCName, ForestGrid)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "editForest_Click")
        End Try
    End Sub

    Private Sub DeleteForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteForest.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                If ForestGrid.Rows.Count > 0 AndAlso ForestGrid.SelectedRows.Count > 0 Then
                    Dim DCName As String = String.Empty
                    DCName = ForestGrid.SelectedRows.Item(0).Cells("forestDCName").Value.ToString
                    ADConnectionManager.DeleteForestConnectionEntry(DCName, ForestGrid)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForest_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Reloads the forest connections into the forest grid.
    ''' </summary>
    Private Sub RefreshForestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshForestButton.Click
        Try

            If trvSettings.SelectedNode.Tag = FOREST_NODE Then

                ADConnectionManager.LoadExistingForestConnection(ForestGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Connects to the forests with the provided credentials and reloads the forest grid.
    ''' </summary>
    Private Sub ConnectForestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectForestButton.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ' Runs the "LDAPFORESTCONNECTION" process for the forest grid, then reloads the
                ' grid from the stored forest connections.
                ADConnectionManager.ShowProcessStatus("LDAPFORESTCONNECTION", ForestGrid)
                ADConnectionManager.LoadExistingForestConnection(ForestGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForest_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other connection handlers, this one has no node check and no Try block. After
    ''' enumerating domains in a forest, it reloads the connections grid.
    ''' </summary>
    Private Sub AddDomainsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsButton.Click
        ADConnectionManager.EnumerateDomainsInForest()
        ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
    End Sub
End Class
End Namespace
