' Runs a four-step configuration wizard. Step 1 is a welcome page. Step 2 picks Access (MDB) or
' SQL Server storage and its authentication. Step 3 validates that choice and then offers computer
' enumeration through the browser service or Active Directory. Step 4 manages domain credentials
' in a connections grid. The integer m_uiCurrentStep holds the wizard's position: Next and Back
' change it and then call ToggleFrames, which shows the matching panel, validates on entering step
' 3 and sets the Back, Next and Finish buttons. Choices are pushed into the shared
' ADConnectionManager and written to a settings XML file through DatabaseHelper, SQL credentials
' go to ProfileManagment, and database creation starts the "SQLDB" process on the statusupdater
' field, whose ProcessStart event calls InitializeSQLDB.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms

Imports VB = Microsoft.VisualBasic

Imports Pelvera.Office.Application
Imports Pelvera.Office.Application.UI

Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography

Imports NTFSAuditorCommon
Imports System.ComponentModel
Imports NTFSAuditorManager
Imports System.Reflection
Imports ReportScheduling

Namespace NTFSAUDITOR
''' <summary>
''' Most handlers below wrap their work in Try/Catch and pass Err.Number and Err.Description to
''' mGlob.WriteToLog together with MODULE_NAME and a handler name, so an exception ends in the log
''' instead of reaching the caller. cmdBack_Click, DialogTabs_Closing and statusupdater_ProcessStart
''' have no such guard, so a failure there propagates.
''' </summary>
Public Class frmStartupWizard

    Public Sub New()
        InitializeComponent()
    End Sub 'New

    ''' <summary>
    ''' Stores the caller's flag in ShowWizard before the form loads, so the Load handler can read
    ''' it.
    ''' </summary>
    Public Sub New(ByVal ShowAppWizard As Boolean)
        InitializeComponent()
        ShowWizard = ShowAppWizard
    End Sub 'New

    ''' <summary>
    ''' Passed as the module argument to every WriteToLog call in this form, so each log entry names
    ''' this form as its source.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFS Security AuditorNTFSAUDITOR-Main-" & "frmStartupWizard"

    ''' <summary>
    ''' Tag values for the settings tree: trvSettings_AfterSelect compares each selected node's Tag
    ''' with these strings to choose which panel and header text to show.
    ''' </summary>
    Public Const APP_NODE As String = "ntfsauditnode"
    Public Const EMAIL_NODE As String = "emailnode"
    Public Const SQL_NODE As String = "sqlnode"
    Public Const CONNECTION_NODE As String = "connection"
    Public Const ENUMERATION_NODE As String = "enumeration"
    Public Const PROFILE_NODE As String = "profilemanager"
    ''' <summary>
    ''' Tag values for the connection toolbar items: ConMgrOptions_ItemClicked dispatches on the
    ''' clicked item's Tag, and PROPERTIES matches but does nothing.
    ''' </summary>
    Public Const NEW_CONNECTION As String = "newconnection"
    Public Const EDIT_CONNECTION As String = "editconnection"
    Public Const DELETE_CONNECTION As String = "deleteconnection"
    Public Const PROPERTIES As String = "properties"
    Public Const FOREST_NODE As String = "forestnode"
    Public Const NEW_FOREST As String = "newforest"
    Public Const EDIT_FOREST As String = "editforest"
    Public Const DELETE_FOREST As String = "deleteforest"

    Private m_EventId As String = String.Empty
    Private m_ToSelectNodeTag As String = String.Empty
    ''' <summary>
    ''' Declared WithEvents so that ProcessStart and ProcessCancel below receive its events.
    ''' StartProcess is called with "Load" from Load and the profile node, and with "SQLDB" when
    ''' databases must be created, and the ProcessStart handler chooses its work by that name.
    ''' </summary>
    Private WithEvents statusupdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Current wizard step: 0 until Load sets it to 1, then 1 to 4 as Next and Back move. 1 is
    ''' welcome, 2 is database settings, 3 is enumeration (entered only after SQL validation
    ''' succeeds) and 4 is domain credentials.
    ''' </summary>
    Private m_uiCurrentStep As Integer = 0
    ''' <summary>
    ''' The step at which Finish becomes enabled and Next disabled. Every assignment in this form
    ''' sets it to 4, and step headers print it minus one as the total, because the welcome page is
    ''' not counted.
    ''' </summary>
    Private m_uiMaxSteps As Integer = 4
    ''' <summary>
    ''' Records whether Active Directory enumeration is chosen; it is set by the enumeration radio
    ''' handler and by ToggleFrames at step 3.
    ''' </summary>
    Private bIsADSelected As Boolean = False
    ''' <summary>
    ''' Becomes True once CreatePreliminarySQLDatabases has run. ToggleFrames checks it so that
    ''' passing through step 3 again, for example after Back from step 4, does not start database
    ''' creation a second time.
    ''' </summary>
    Private bCreateDatabases As Boolean = False
    Private m_blnShowDisplayWizard As Boolean
    Public Property ShowWizard() As Boolean
        Get
            Return m_blnShowDisplayWizard
        End Get
        Set(ByVal value As Boolean)
            m_blnShowDisplayWizard = value
        End Set
    End Property 'ShowWizard

    Public Property ToSelectNodeTag() As String
        Get
            Return m_ToSelectNodeTag
        End Get
        Set(ByVal value As String)
            m_ToSelectNodeTag = value
        End Set
    End Property 'ToSelectNodeTag


    Public Property EventId() As String
        Get
            Return m_EventId
        End Get
        Set(ByVal value As String)
            m_EventId = value
        End Set
    End Property

#Region "OK button click"

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
        End Try
    End Sub 'OK_Button_Click
#End Region

#Region "SetDataBaseOptions"


    ''' <summary>
    ''' Syncs the database panel with the radio buttons and pushes the chosen back end into
    ''' ADConnectionManager. With SQL chosen, it reselects the authentication radio from the stored
    ''' auth mode and reapplies the user name and password enabling rules.
    ''' </summary>
    Public Sub SetDataBaseOptions()
        Try

            ' All SQL connection controls follow the SQL radio, so choosing MDB greys out the
            ' server name, both authentication options and the credentials.
            SqlAuthRadioButton.Enabled = SqlDatabaseRadioButton.Checked
            SqlServerNameTextBox.Enabled = SqlDatabaseRadioButton.Checked
            WindowsAuthRadioButton.Enabled = SqlDatabaseRadioButton.Checked
            SqlUserNameComboBox.Enabled = SqlDatabaseRadioButton.Checked
            SqlPasswordTextBox.Enabled = SqlDatabaseRadioButton.Checked

            ' Further narrows the user name and password enabling when SQL authentication is
            ' checked; see optSqlAuth_CheckedChanged for the rule.
            If SqlAuthRadioButton.Checked Then
                'CHECK FOR SQL AUTH
                optSqlAuth_CheckedChanged(New Object, New System.EventArgs)
            End If

            If MdbDatabaseRadioButton.Checked Then
                'MDB OPTION
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            ElseIf SqlDatabaseRadioButton.Checked Then

                'SQL OPTION
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                ' This test always holds, because the line above has just set the value to SQL.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' Any stored mode other than Windows authentication is treated as SQL
                    ' authentication, and the stored user name is put back into the combo box.
                    If ADConnectionManager.CurrentAuthMode <> NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                        'SQL AUTH
                        SqlAuthRadioButton.Checked = True
                        SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
                    Else
                        'WIN AUTH
                        WindowsAuthRadioButton.Checked = True
                    End If
                    ' Runs after the radio has been set, so the user name and password boxes
                    ' follow the authentication mode just restored.
                    optSqlAuth_CheckedChanged(New Object, New System.EventArgs)

                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetDataBaseOptions")
        End Try
    End Sub 'SetDataBaseOptions
#End Region


#Region "cmdcancel_Click"
    ''' <summary>
    ''' Sets DialogResult.OK just as the Finish handler does, so a caller cannot tell cancel from
    ''' finish by the dialog result. It saves nothing, although FormClosed still persists the
    ''' startup checkbox.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Cancel_Button_Click")
        End Try
    End Sub
#End Region

#Region "frmStartupWizard_Activated"
    ''' <summary>
    ''' Each time the form regains focus, the edit, delete and connect buttons are re-evaluated
    ''' against the connections grid, because dialogs opened from ADConnectionManager may have added
    ''' or removed rows.
    ''' </summary>
    Private Sub frmConfigurationSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        InvalidateEditItems()
    End Sub 'frmConfigurationSettings_Activated
#End Region

#Region "frmStartupWizard_CausesValidationChanged"
    Private Sub frmConfigurationSettings_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CausesValidationChanged

    End Sub 'frmConfigurationSettings_CausesValidationChanged
#End Region

#Region "frmStartupWizard_FormClosed"
    ''' <summary>
    ''' Persists the show-at-startup checkbox on every close, whether by Finish, Cancel or the
    ''' window frame, and clears the main menu item's check that Load set, so the menu reflects
    ''' whether this wizard is open.
    ''' </summary>
    Private Sub frmConfigurationSettings_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        DatabaseHelper.SetStartupWizardVisibleSetting(Me.ShowAtStartupCheckBox.Checked)
        MainForm.ConfigurationWizardToolStripMenuItem.Checked = False
    End Sub 'frmConfigurationSettings_FormClosed
#End Region

#Region "frmConfigurationSettings_Load"
    ''' <summary>
    ''' Prepares the wizard: marks the menu item, loads the connections grid and stored SQL settings
    ''' into the controls, puts the wizard on step 1 and lets ToggleFrames draw the welcome page.
    ''' </summary>
    Private Sub frmConfigurationSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty

        Try
            MainForm.ConfigurationWizardToolStripMenuItem.Checked = True

            If ShowWizard = True Then
                Me.ShowAtStartupCheckBox.Checked = False

            Else
                Me.ShowAtStartupCheckBox.Checked = False

            End If
            ' The existing directory bindings are shown only when enumeration is already set to
            ' Active Directory.
            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                ADConnectionManager.ShowStatusForExistingBindings()
            End If


            ' The ProcessStart handler has no case for "Load", so this start only switches the
            ' updater to marquee style.
            statusupdater.StartProcess(Me, "Load", Nothing)

            ' The grid is filled before InvalidateEditItems runs, so the edit, delete and connect
            ' buttons match the loaded rows.
            ADConnectionManager.LoadExistingConnection(Me.ConnectionsGrid)
            InvalidateEditItems()

            ' Fills the user combo box with the stored profiles and selects the stored SQL user.
            ' Setting the selection raises SelectedIndexChanged, whose handler loads that
            ' profile's password into the password box.
            Me.LoadUserCreatedProfiles(Me.SqlUserNameComboBox, ADConnectionManager.SQLServerUserName)
            Me.SqlServerNameTextBox.Text = ADConnectionManager.SQLServerName

            ' Any auth mode other than Windows authentication selects SQL authentication, the same
            ' rule used in SetDataBaseOptions.
            If ADConnectionManager.CurrentAuthMode <> NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                Me.SqlAuthRadioButton.Checked = True
                Me.SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
            Else
                Me.WindowsAuthRadioButton.Checked = True
            End If

            ' The button states set below are those for step 1, and ToggleFrames recomputes them
            ' from the step counter right after.
            m_uiCurrentStep = 1

            Me.EmptyPanel.BringToFront()
            Me.BackButton.Enabled = False
            Me.NextButton.Enabled = True
            Me.FinishButton.Enabled = False
            Me.cmdCancel.Enabled = True

            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                m_uiMaxSteps = 4
            Else
                m_uiMaxSteps = 4
            End If

            ' At step 1, ToggleFrames shows the welcome text; because 1 is not the maximum of 4,
            ' Next stays enabled and Finish disabled, and Back is disabled.
            ToggleFrames()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConfigurationSettings_Load")
        End Try
    End Sub 'frmConfigurationSettings_Load
#End Region

#Region "Invalidate Edit Items"
    ''' <summary>
    ''' Enables edit, delete and connect only when the connections grid has at least one row. It
    ''' runs on activation, after loads and on every cell paint of both grids, so the buttons track
    ''' the grid without explicit calls after each change.
    ''' </summary>
    Public Sub InvalidateEditItems()
        Try
            If Me.ConnectionsGrid.Rows.Count > 0 Then
                Me.editconnection.Enabled = True
                Me.deleteconnection.Enabled = True
                Me.ConnectButton.Enabled = True
            Else
                Me.editconnection.Enabled = False
                Me.deleteconnection.Enabled = False
                Me.ConnectButton.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")
        End Try
    End Sub
#End Region

#Region "trvSettings_AfterSelect"
    ''' <summary>
    ''' Maps a settings tree node to its panel and header text. Tag is compared by value with the
    ''' node constants, and a tag that matches none leaves the display unchanged.
    ''' </summary>
    Private Sub trvSettings_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)

        Try
            ' The application root node shows the empty panel with generic instructions.
            If e.Node.Tag = APP_NODE Then
                Me.EmptyPanel.BringToFront()
                Me.EmptyDetailsLabel.Text = "Select a setting from the list of settings to configure."
                Me.HeaderLabel.Text = "Welcome to NTFS Security Auditor configuration settings"
                Me.HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf e.Node.Tag = EMAIL_NODE Then
                Me.HeaderLabel.Text = "E-mail Settings"
                Me.HeaderDescriptionLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
            ElseIf e.Node.Tag = PROFILE_NODE Then
                Me.HeaderLabel.Text = "User Connection Profiles"
                Me.HeaderDescriptionLabel.Text = "NTFS Security Auditor can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
                ' Starting the "Load" process here only sets marquee style, because ProcessStart
                ' handles nothing but "SQLDB".
                statusupdater.StartProcess(Me, "Load", Nothing)
            ElseIf e.Node.Tag = ENUMERATION_NODE Then
                Me.EnumerationPanel.BringToFront()
                Me.HeaderLabel.Text = "Computer Enumeration"
                Me.HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                ' The radio matching the current enumeration mode is checked, which raises
                ' optAD_CheckedChanged if the radio actually changes.
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    Me.NetBrowserRadioButton.Checked = True
                ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    Me.ActiveDirectoryRadioButton.Checked = True
                End If
                DatabaseHelper.InitializeEnumSettings()
            ElseIf e.Node.Tag = CONNECTION_NODE Then
                ' The credential grid is meaningful only for Active Directory enumeration;
                ' otherwise the empty panel explains that.
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    Me.ConnectionManagerPanel.BringToFront()
                Else
                    Me.EmptyPanel.BringToFront()
                    Me.EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                Me.HeaderLabel.Text = "Domain Credentials"
                Me.HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
            ElseIf e.Node.Tag = SQL_NODE Then
                Me.SqlPanel.BringToFront()
                Me.HeaderLabel.Text = "Database Settings"
                Me.HeaderDescriptionLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                ' Mirrors step 2 of ToggleFrames: radios are set from the stored back end and auth
                ' mode, and profiles are reloaded only for SQL authentication.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    SqlDatabaseRadioButton.Checked = True
                    If ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                        WindowsAuthRadioButton.Checked = True
                    ElseIf ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                        SqlAuthRadioButton.Checked = True
                        Me.LoadUserCreatedProfiles(Me.SqlUserNameComboBox, ADConnectionManager.SQLServerUserName)
                    End If
                Else
                    MdbDatabaseRadioButton.Checked = True
                End If

            ElseIf e.Node.Tag = FOREST_NODE Then
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Else
                    Me.EmptyPanel.BringToFront()
                    Me.EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                Me.HeaderLabel.Text = "Domain Enumeration Manager"
                Me.HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvSettings_AfterSelect")
        End Try

    End Sub 'trvSettings_AfterSelect
#End Region

#Region "Method to set Panel Description"
    ''' <summary>
    ''' Shows the welcome panel and text when the wizard is on step 1; at any other step the method
    ''' changes nothing.
    ''' </summary>
    Public Sub SetPanelDescription()
        Try
            If m_uiCurrentStep = 1 Then
                Me.EmptyPanel.BringToFront()
                Me.HeaderLabel.Text = "Welcome to NTFS Security Auditor configuration settings"
                Me.HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf m_uiCurrentStep = 1 Then
                Me.EnumerationPanel.BringToFront()
                Me.HeaderLabel.Text = "Computer Enumeration"
                Me.HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPanelDescription")
        End Try
    End Sub
#End Region

#Region "Method to check the Mail Address is valid"
    ''' <summary>
    ''' Rejects an address on the first failed check and returns True only when all pass. Each Exit
    ''' Try leaves the Try block, and the Finally block copies bValid into the result, so every exit
    ''' returns False unless the last line inside was reached.
    ''' </summary>
    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean
        Dim bValid As Boolean = False
        Dim strMailArray() As String = {}
        Try
            ' A null or empty input skips all checks and returns False without logging anything.
            If Not String.IsNullOrEmpty(EmailAddress) Then
                ' Trimming first means surrounding spaces do not trip the leading and trailing dot
                ' or @ checks.
                EmailAddress = EmailAddress.Trim()
                'If @ is missing, fail the regex
                If Not EmailAddress.Contains("@") Then
                    Exit Try
                End If
                'if starts with dot(.) fail
                If EmailAddress.StartsWith(".") Then
                    Exit Try
                End If
                'if ends with dot(.) fail
                If EmailAddress.EndsWith(".") Then
                    Exit Try
                End If
                'if 2 dots are placed consequetively, fail...
                If EmailAddress.Contains("..") Then
                    Exit Try
                End If
                'If @ is placed at first, fail
                If EmailAddress.StartsWith("@") Then
                    Exit Try
                End If
                'If @ is placed at end, fail
                If EmailAddress.EndsWith("@") Then
                    Exit Try
                End If
                ' The earlier checks guarantee at least one @ that is neither first nor last, so
                ' the split yields at least two non-empty parts and index 1 below is valid.
                strMailArray = EmailAddress.Split("@")
                'if more than one @ fail
                If strMailArray.GetUpperBound(0) > 1 Then
                    Exit Try
                End If
                'Domain name must always have a dot
                If Not (strMailArray(1).Contains(".")) Then
                    Exit Try
                End If
                'Domain name must not start with dash(-)
                If strMailArray(1).StartsWith("-") Then
                    Exit Try
                End If
                'If dot is placed at the end of the mail name, fail
                If strMailArray(0).EndsWith(".") Then
                    Exit Try
                End If
                bValid = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidMailAddress")
            bValid = False
        Finally
            ' Runs on every path, including the Exit Try jumps and the Catch, so the function's
            ' result is always the last value of bValid.
            IsValidMailAddress = bValid
        End Try
    End Function
#End Region

#Region "Initialize SQL DB"

    ''' <summary>
    ''' Makes sure the back-end tables exist for whichever database type ADConnectionManager
    ''' currently holds. It reports progress through statusupdater and is called from
    ''' statusupdater_ProcessStart when a "SQLDB" process starts.
    ''' </summary>
    Public Sub InitializeSQLDB()
        statusupdater.OnProcessStatusUpdate("Creating databases.....")
        Dim prepareDB As New DataHandler
        ' The SQL back end checks its tables through CheckSQLDBTables, which also covers
        ' EvalSettings; the MDB branch does not check that table.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            prepareDB.CheckSQLDBTables("DomainList")
            prepareDB.CheckSQLDBTables("DomainList")
            prepareDB.CheckSQLDBTables("Filter")
            prepareDB.CheckSQLDBTables("TempScheduleInfo")
            prepareDB.CheckSQLDBTables("EvalSettings")
            statusupdater.OnProcessStatusUpdate("Finishing database creation.....")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The MDB checks need the application path set on the handler first, so GStr_Path is
            ' assigned before any CheckDb call.
            prepareDB.GStr_Path = mGlob.CurrentPath("", True)
            prepareDB.CheckDb("DomainList")
            prepareDB.CheckDb("Filter")
            prepareDB.CheckDb("TempScheduleInfo")
        End If
        ' Posted whichever branch ran, including when the back end is neither SQL nor MDB and no
        ' tables were checked.
        statusupdater.OnProcessStatusUpdate("Checking evaluation status.....")
    End Sub
#End Region

#Region "Check and create SQL profile settings"
    ''' <summary>
    ''' Appends a profile row to the XML profile file, creating the file first if it does not exist.
    ''' Writing a new empty DataSet produces a file with no tables, which CreateProfileXMLFile then
    ''' detects and fills with a fresh Profile Details table.
    ''' </summary>
    Private Sub CheckandCreateProfileSettings(ByVal strFilePath As String, ByVal strProfileName As String, ByVal strProfileDescription As String)
        Dim prfDataSet As New DataSet("NTFSAUDITORPROFILE")
        Try
            If Not File.Exists(strFilePath) Then
                prfDataSet.WriteXml(strFilePath)

            End If
            CreateProfileXMLFile(strFilePath, strProfileName, strProfileDescription)
            Exit Sub
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateProfileSettings")
        Finally
            prfDataSet = Nothing
        End Try
    End Sub
#End Region

#Region "Creating XML profile file"
    ''' <summary>
    ''' Reads the profile XML, adds one row for the given name and description, and writes the whole
    ''' set back. Names are not checked for duplicates, so adding the same name twice stores two
    ''' rows.
    ''' </summary>
    Private Sub CreateProfileXMLFile(ByVal strProfilePath As String, ByVal strProfileName As String, ByVal strProfileDescription As String)
        Dim prfDataSet As New DataSet("NTFSAUDITORPROFILE")
        Try
            prfDataSet.ReadXml(strProfilePath)
            ' No tables means the file was newly created or empty, so the Profile Details table
            ' with its two columns is built here, with the first row already added.
            If prfDataSet.Tables.Count <= 0 Then
                'CREATE NEW PROFILE DATATABLE
                Dim dtProfileDetails As New DataTable("Profile Details")
                dtProfileDetails.Columns.Add("Profile Name")
                dtProfileDetails.Columns.Add("Description")
                Dim drProfileDetails As DataRow = dtProfileDetails.NewRow()
                drProfileDetails(0) = strProfileName
                drProfileDetails(1) = strProfileDescription
                dtProfileDetails.Rows.Add(drProfileDetails)
                drProfileDetails = Nothing
                If Not prfDataSet.Tables.Contains(dtProfileDetails.TableName) Then
                    prfDataSet.Tables.Add(dtProfileDetails)
                End If
                dtProfileDetails = Nothing
            Else
                ' Writes by column position, assuming the first table has Profile Name and
                ' Description as columns 0 and 1, as the branch above creates them.
                Dim drProfileDetails As DataRow = prfDataSet.Tables(0).NewRow()
                drProfileDetails(0) = strProfileName
                drProfileDetails(1) = strProfileDescription
                prfDataSet.Tables(0).Rows.Add(drProfileDetails)
                drProfileDetails = Nothing
            End If
            ' Marking rows unchanged before WriteXml keeps the file free of change-tracking state;
            ' without diff-gram output, rows are written with their current values either way.
            prfDataSet.AcceptChanges()
            prfDataSet.WriteXml(strProfilePath)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateProfileXMLFile")
        Finally
            prfDataSet = Nothing
        End Try
    End Sub
#End Region

#Region "Finding Profile Description"
    ''' <summary>
    ''' Returns the description of the first row whose Profile Name matches, or an empty string when
    ''' the file, table or row is missing. If duplicate names exist, only the first row's
    ''' description is returned.
    ''' </summary>
    Public Function FindDescription(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim strDescription As String = String.Empty
        Dim dsProfile As New DataSet("NTFSAUDITORPROFILE")
        Try
            If File.Exists(FilePath) Then
                dsProfile.ReadXml(FilePath)
                If dsProfile.Tables.Count > 0 Then
                    ' Tables("Profile Details") gives Nothing when the file has tables but none
                    ' with that name; Select then throws, the error is logged, and the empty
                    ' string is returned.
                    Dim drProfile() As DataRow = dsProfile.Tables("Profile Details").Select("[Profile Name]=" & NTFSAuditorCommon.mGlob.Quotes(ProfileName))
                    For Each dr As DataRow In drProfile
                        strDescription = dr("Description").ToString()
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDescription")
        End Try
        Return strDescription
    End Function
#End Region

#Region "Remove Profile Details"
    ''' <summary>
    ''' Deletes every row whose Profile Name matches and rewrites the file. The function returns an
    ''' empty string on every path; its effect is the rewritten file.
    ''' </summary>
    Public Function RemoveProfileDetails(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim strDescription As String = String.Empty
        Dim dsProfile As New DataSet("NTFSAUDITORPROFILE")

        Try
            If File.Exists(FilePath) Then
                dsProfile.ReadXml(FilePath)
                If dsProfile.Tables.Count > 0 Then
                    Dim drProfile() As DataRow = dsProfile.Tables("Profile Details").Select("[Profile Name]=" & NTFSAuditorCommon.mGlob.Quotes(ProfileName))
                    ' The loop walks the array returned by Select, not the Rows collection, so
                    ' removing rows while iterating does not disturb the enumeration, and all
                    ' duplicates of the name are removed.
                    For Each dr As DataRow In drProfile
                        dsProfile.Tables("Profile Details").Rows.Remove(dr)
                        dsProfile.AcceptChanges()
                    Next
                    ' The file is rewritten even when no row matched, leaving its content as it
                    ' was read.
                    dsProfile.WriteXml(FilePath)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveProfileDetails")
        End Try
        Return strDescription
    End Function
#End Region

#Region "optAD_CheckedChanged"
    ''' <summary>
    ''' Handles both enumeration radios. Switching options raises this once for the radio being
    ''' cleared and once for the one being checked, and either way the mode is taken from whichever
    ''' radio is now checked.
    ''' </summary>
    Private Sub optAD_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ActiveDirectoryRadioButton.CheckedChanged, NetBrowserRadioButton.CheckedChanged

        Dim strMode As String = String.Empty

        Try

            ' Sets the shared enumeration mode and the AD flag, then sets Finish and Next from the
            ' step counter, with the same rule ToggleFrames applies.
            If NetBrowserRadioButton.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
                strMode = "Browser Service"
                m_uiMaxSteps = 4
                bIsADSelected = False
                If m_uiMaxSteps = m_uiCurrentStep Then
                    Me.FinishButton.Enabled = True
                    Me.NextButton.Enabled = False
                Else
                    Me.FinishButton.Enabled = False
                    Me.NextButton.Enabled = True
                End If
            ElseIf ActiveDirectoryRadioButton.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
                strMode = "Active Directory"
                bIsADSelected = True
                m_uiMaxSteps = 4
                If m_uiMaxSteps = m_uiCurrentStep Then
                    Me.FinishButton.Enabled = True
                    Me.NextButton.Enabled = False
                Else
                    Me.FinishButton.Enabled = False
                    Me.NextButton.Enabled = True
                End If
            End If
            ConnectionManagerPanel.Enabled = True
            ' Because this calls ToggleFrames, a radio change while step 3 is displayed runs
            ' ValidateSQLSettings again, and, if SQL is chosen and bCreateDatabases is still
            ' False, database creation too.
            ToggleFrames()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optAD_CheckedChanged")
        End Try
    End Sub
#End Region

#Region "ConMgrOptions_ItemClicked"
    ''' <summary>
    ''' Dispatches connection toolbar clicks by item Tag to ADConnectionManager, which also
    ''' refreshes the grid passed to it.
    ''' </summary>
    Private Sub ConMgrOptions_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ConnectionToolStrip.ItemClicked
        Try
            If e.ClickedItem.Tag = NEW_CONNECTION Then
                ADConnectionManager.MakeNewConnection(Me.ConnectionsGrid)
            ElseIf e.ClickedItem.Tag = EDIT_CONNECTION Then
                ' Edit and delete need both a non-empty grid and a selected row; without them the
                ' click is ignored.
                If Me.ConnectionsGrid.Rows.Count > 0 AndAlso Me.ConnectionsGrid.SelectedRows.Count > 0 Then
                    ' Only the first selected row is used, identified by its DomainName cell, so
                    ' with several rows selected just one domain is edited or deleted.
                    Dim strDomain As String = Me.ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString()
                    ADConnectionManager.EditExistingConnection(strDomain, Me.ConnectionsGrid)
                End If
            ElseIf e.ClickedItem.Tag = PROPERTIES Then
            ElseIf e.ClickedItem.Tag = DELETE_CONNECTION Then
                If Me.ConnectionsGrid.Rows.Count > 0 AndAlso Me.ConnectionsGrid.SelectedRows.Count > 0 Then
                    Dim strDomain As String = Me.ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString()
                    ADConnectionManager.DeleteConnectionEntry(strDomain, Me.ConnectionsGrid)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConMgrOptions_ItemClicked")
        End Try

    End Sub
#End Region

#Region "RefreshConnection_Click"
    ''' <summary>
    ''' Reloads the connections grid from ADConnectionManager; the next cell paint then re-evaluates
    ''' the edit buttons.
    ''' </summary>
    Private Sub RefreshConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshConnectionsButton.Click
        Try
            ADConnectionManager.LoadExistingConnection(Me.ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub
#End Region

#Region "Connect_Click"
    ''' <summary>
    ''' Runs the LDAP connection status process for the grid's connections and then reloads the grid
    ''' so any status changes appear.
    ''' </summary>
    Private Sub Connect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectButton.Click
        Try
            ADConnectionManager.ShowProcessStatus("LDAPCONNECTION", Me.ConnectionsGrid)
            ADConnectionManager.LoadExistingConnection(Me.ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Connect_Click")
        End Try
    End Sub
#End Region

#Region "Cancel pressed"
    Private Sub statusupdater_ProcessCancel(ByVal sender As Object, ByVal e As ProcessCancelEventArgs) Handles statusupdater.ProcessCancel

    End Sub
#End Region

#Region "SQL DB process Start"
    ''' <summary>
    ''' Sets marquee progress for every process, then runs InitializeSQLDB for "SQLDB". Any other
    ''' name, such as "Load", gets no further work here.
    ''' </summary>
    Private Sub statusupdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles statusupdater.ProcessStart
        statusupdater.MarqueeStyle = True
        Select Case e.ProcessName
            Case "SQLDB"
                InitializeSQLDB()
        End Select
    End Sub
#End Region

#Region "Invalidate Painting"
    ''' <summary>
    ''' Cell painting happens often, which keeps the edit, delete and connect buttons in step with
    ''' the grid's row count after any refresh.
    ''' </summary>
    Private Sub dgConnections_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ConnectionsGrid.CellPainting
        InvalidateEditItems()
    End Sub
#End Region

#Region "Panel3 Paint"
    Private Sub Panel3_Paint(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
#End Region

#Region "chkStartup_CheckStateChanged"
    Private Sub chkShowTip_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            DatabaseHelper.SetStartupWizardVisibleSetting(Me.ShowAtStartupCheckBox.Checked)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub
#End Region

#Region "Validating SQL Setings"
    ''' <summary>
    ''' Validates and applies the database page, but only while the wizard is on step 3; at any
    ''' other step it returns False. For SQL it requires a server name, plus a user name and
    ''' password under SQL authentication, and applies the settings only after CheckSQLExistence
    ''' succeeds. For MDB it saves the settings and always succeeds.
    ''' </summary>
    Public Function ValidateSQLSettings() As Boolean
        Dim strSqlserverName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim bIsNTAuth As Boolean = False
        Dim strPassword As String = String.Empty
        Dim strSQLFile As String = String.Empty
        Dim bIscreateDb As Boolean = False
        Try

            If m_uiCurrentStep = 3 Then

                ' Every branch writes to SQLServerDetails.xml in the Settings folder under the
                ' application path.
                strSQLFile = System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")

                If SqlDatabaseRadioButton.Checked Then

                    strSqlserverName = Me.SqlServerNameTextBox.Text.Trim()
                    strUserName = Me.SqlUserNameComboBox.Text.Trim()
                    strPassword = Me.SqlPasswordTextBox.Text.Trim()
                    ' -- Connecting SQL Server ---
                    If Not String.IsNullOrEmpty(strSqlserverName) Then
                        If SqlAuthRadioButton.Checked Then
                            If Not String.IsNullOrEmpty(strUserName) Then
                                If Not String.IsNullOrEmpty(strPassword) Then
                                    bIsNTAuth = False
                                    ' Passes 1 for SQL authentication, with the typed user name
                                    ' and password, and a name built from a fixed prefix and this
                                    ' computer's name.
                                    If DatabaseHelper.CheckSQLExistence(strSqlserverName, "NTFSSecurityAuditor-" & My.Computer.Name, 1, strUserName, strPassword) = True Then
                                        ' send the sql settings
                                        DatabaseHelper.CheckandCreateDatabaseSettings(strSQLFile, "SQL", bIsNTAuth, strSqlserverName, strUserName, ADConnectionManager.EnumerationMode)
                                        ' The password is stored as a profile first and read back
                                        ' through GetPasswordForProfile, so ADConnectionManager
                                        ' holds the value the profile store returns rather than
                                        ' the text box content.
                                        ProfileManagment.AddProfile(strUserName, strPassword)
                                        ADConnectionManager.SQLServerName = strSqlserverName
                                        ADConnectionManager.SQLServerUserName = strUserName
                                        ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                                        ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication
                                        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                                        bIscreateDb = True
                                    End If
                                Else
                                    DatabaseHelper.ShowTip(FirstToolTip, "For SQL authentication, password should not be empty.", Me.SqlPasswordTextBox, "Invalid", ToolTipIcon.Warning)
                                    DatabaseHelper.ShowTip(FirstToolTip, "For SQL authentication, password should not be empty.", Me.SqlPasswordTextBox, "Invalid", ToolTipIcon.Warning)
                                End If
                            Else
                                DatabaseHelper.ShowTip(FirstToolTip, "Enter user name.", Me.SqlUserNameComboBox, "Invalid", ToolTipIcon.Warning)
                                DatabaseHelper.ShowTip(FirstToolTip, "Enter user name.", Me.SqlUserNameComboBox, "Invalid", ToolTipIcon.Warning)
                            End If
                        Else
                            ' NT Integrated Auth
                            bIsNTAuth = True
                            ' Passes 0 for Windows authentication; the user name and password are
                            ' passed as typed but are not stored in a profile on this branch.
                            If DatabaseHelper.CheckSQLExistence(strSqlserverName, "NTFSSecurityAuditor-" & My.Computer.Name, 0, strUserName, strPassword) = True Then
                                ' send the sql settings
                                DatabaseHelper.CheckandCreateDatabaseSettings(strSQLFile, "SQL", bIsNTAuth, strSqlserverName, strUserName, ADConnectionManager.EnumerationMode)
                                ADConnectionManager.SQLServerName = strSqlserverName
                                ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication 'windows auth
                                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                                bIscreateDb = True
                            End If
                        End If
                    Else
                        DatabaseHelper.ShowTip(FirstToolTip, "Enter SQL server name.", Me.SqlServerNameTextBox, "Invalid", ToolTipIcon.Warning)
                        DatabaseHelper.ShowTip(FirstToolTip, "Enter SQL server name.", Me.SqlServerNameTextBox, "Invalid", ToolTipIcon.Warning)
                    End If
                Else
                    ' The MDB branch still records the SQL text fields and the auth radio in the
                    ' settings file, but sets the back end to MDB and needs no connection test.
                    strSqlserverName = Me.SqlServerNameTextBox.Text.Trim()
                    strUserName = Me.SqlUserNameComboBox.Text.Trim()
                    strPassword = Me.SqlPasswordTextBox.Text.Trim()
                    If Me.WindowsAuthRadioButton.Checked Then
                        bIsNTAuth = True
                    Else
                        bIsNTAuth = False
                    End If
                    DatabaseHelper.CheckandCreateDatabaseSettings(strSQLFile, "MDB", bIsNTAuth, strSqlserverName, strUserName, ADConnectionManager.EnumerationMode)
                    ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                    bIscreateDb = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateSQLSettings")
        End Try
        ' True only when the settings were applied; False after a validation failure, a failed
        ' existence check, an exception or a call outside step 3.
        Return bIscreateDb

    End Function

    ''' <summary>
    ''' The IIf expression enables the user name and password only when both SQL storage and SQL
    ''' authentication are chosen. If SQL storage is checked, the result is
    ''' SqlAuthRadioButton.Checked; if it is not, the result is SqlDatabaseRadioButton.Checked,
    ''' which is then False.
    ''' </summary>
    Private Sub optSqlAuth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SqlAuthRadioButton.CheckedChanged

        Try

            SqlUserNameComboBox.Enabled = IIf(SqlDatabaseRadioButton.Checked, SqlAuthRadioButton.Checked, SqlDatabaseRadioButton.Checked)
            SqlPasswordTextBox.Enabled = IIf(SqlDatabaseRadioButton.Checked, SqlAuthRadioButton.Checked, SqlDatabaseRadioButton.Checked)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optSqlAuth_CheckedChanged")
        End Try


    End Sub

#End Region

#Region "find sql server details"
    ''' <summary>
    ''' Fills the ByRef outputs from the SQLProfile Details table of the given XML file. If several
    ''' rows have a server name, the loop overwrites the outputs, so the last row wins. Without the
    ''' file, table or rows the outputs keep the caller's values. The return value is an empty
    ''' string on every path.
    ''' </summary>
    Public Function FindSQLServerDetails(ByVal strFilePath As String, ByRef strSQLServerName As String, ByRef IsWindows As Boolean, ByRef strSQLUserName As String) As String
        Dim strDescription As String = String.Empty
        Dim dsSqlProfile As New DataSet("SQLPROFILE")
        Try
            If File.Exists(strFilePath) Then
                dsSqlProfile.ReadXml(strFilePath)
                If dsSqlProfile.Tables.Count > 0 Then
                    ' Rows with an empty SQLServerName are skipped by the filter.
                    Dim drProfile() As DataRow = dsSqlProfile.Tables("SQLProfile Details").Select("[SQLServerName]<>''")
                    For Each dr As DataRow In drProfile
                        strSQLServerName = dr("SQLServerName").ToString()
                        ' The column text is converted implicitly to Boolean, so the file must
                        ' hold a value that VB can convert, such as True or False; otherwise the
                        ' conversion throws and the error is logged.
                        IsWindows = dr("SQLISWINDOWS").ToString()
                        strSQLUserName = dr("SQLUserName").ToString()
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindSQLServerDetails")
        End Try
        Return strDescription
    End Function
#End Region

#Region "optMDBDatabase_CheckedChanged"
    ''' <summary>
    ''' Handles both storage radios, so it runs for the radio being cleared and again for the one
    ''' being checked. It enables the SQL controls and, when the stored back end is already SQL,
    ''' restores the authentication radio and user name from ADConnectionManager.
    ''' </summary>
    Private Sub optMDBDatabase_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MdbDatabaseRadioButton.CheckedChanged, SqlDatabaseRadioButton.CheckedChanged
        Try
            SqlAuthRadioButton.Enabled = SqlDatabaseRadioButton.Checked
            SqlServerNameTextBox.Enabled = SqlDatabaseRadioButton.Checked
            WindowsAuthRadioButton.Enabled = SqlDatabaseRadioButton.Checked
            SqlUserNameComboBox.Enabled = SqlDatabaseRadioButton.Checked
            SqlPasswordTextBox.Enabled = SqlDatabaseRadioButton.Checked
            If SqlAuthRadioButton.Checked Then
                'check for sql auth
                optSqlAuth_CheckedChanged(sender, e)
            End If
            If MdbDatabaseRadioButton.Checked Then
                'mdb option

            ElseIf SqlDatabaseRadioButton.Checked Then
                'sql option
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    If ADConnectionManager.CurrentAuthMode <> NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                        'sql auth
                        SqlAuthRadioButton.Checked = True
                        SqlUserNameComboBox.Text = ADConnectionManager.SQLServerUserName
                    Else
                        'win auth
                        WindowsAuthRadioButton.Checked = True
                    End If
                    optSqlAuth_CheckedChanged(sender, e)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optMDBDatabase_CheckedChanged")
        End Try
    End Sub
#End Region

#Region "Load Users created Profiles"
    ''' <summary>
    ''' Rebuilds the combo box from the stored profiles and selects the requested user name, adding
    ''' it as an extra item when no profile has that exact name.
    ''' </summary>
    Public Sub LoadUserCreatedProfiles(ByRef cboUserName As ComboBox, ByVal strUserNameToFind As String)
        Dim lstProfiles As New List(Of String)
        Dim UserNameIndex As Integer = 0
        Try
            cboUserName.Items.Clear()
            lstProfiles = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(lstProfiles.ToArray())
            If cboUserName.Items.Count > 0 Then
                ' For example, profiles sa and admin with a requested name of svc give items sa,
                ' admin, svc; FindStringExact returns -1, svc is appended, and SelectedIndex later
                ' becomes 2.
                UserNameIndex = cboUserName.FindStringExact(strUserNameToFind)
                If UserNameIndex = -1 Then
                    cboUserName.Items.Add(strUserNameToFind)
                End If
            Else
                cboUserName.Items.Add(strUserNameToFind)
            End If
            If cboUserName.Items.Count > 0 Then
                Dim SelectedIndex As Integer = 0
                SelectedIndex = cboUserName.FindStringExact(strUserNameToFind)
                ' Setting SelectedIndex raises SelectedIndexChanged, so
                ' cboSQLUserName_SelectedIndexChanged fills the password box for the chosen
                ' profile.
                cboUserName.SelectedIndex = SelectedIndex
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")
        End Try
    End Sub
#End Region

#Region "cboSQLUserName_SelectedIndexChanged"
    ''' <summary>
    ''' Loads the stored password for a known profile name and clears the box for an unknown one; an
    ''' empty name leaves the password box untouched.
    ''' </summary>
    Private Sub cboSQLUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SqlUserNameComboBox.SelectedIndexChanged
        Try
            If Not String.IsNullOrEmpty(Me.SqlUserNameComboBox.Text) Then
                If ProfileManagment.IsProfileExists(Me.SqlUserNameComboBox.Text) Then
                    ' The box is cleared before the lookup, so if GetPasswordForProfile throws,
                    ' the previous user's password is not left showing.
                    Me.SqlPasswordTextBox.Text = String.Empty
                    Me.SqlPasswordTextBox.Text = ProfileManagment.GetPasswordForProfile(Me.SqlUserNameComboBox.Text)
                Else
                    Me.SqlPasswordTextBox.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboSQLUserName_SelectedIndexChanged")
        End Try
    End Sub
#End Region

#Region "Update Database Settings"
    ''' <summary>
    ''' Writes the settings file from the current radio and text state without testing a connection.
    ''' The server name is taken only when one auth radio is checked, and the user name only for SQL
    ''' authentication.
    ''' </summary>
    Public Sub UpdateDatabaseSettings()
        Dim strDatabaseType As String = String.Empty
        Dim strSqlserverName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim bIsNTAuth As Boolean = False
        Try
            If MdbDatabaseRadioButton.Checked Then
                strDatabaseType = "MDB"
            Else
                strDatabaseType = "SQL"
            End If
            If SqlAuthRadioButton.Checked OrElse WindowsAuthRadioButton.Checked Then
                strSqlserverName = Me.SqlServerNameTextBox.Text.Trim()
                If WindowsAuthRadioButton.Checked Then
                    bIsNTAuth = True
                Else
                    bIsNTAuth = False
                    strUserName = Me.SqlUserNameComboBox.Text.Trim()
                End If
            End If
            DatabaseHelper.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), strDatabaseType, bIsNTAuth, strSqlserverName, strUserName, ADConnectionManager.EnumerationMode)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateDatabaseSettings")
        End Try
    End Sub
#End Region

#Region "New Forest"
    Private Sub newforest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newforest.Click
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "newforest_Click")
        End Try
    End Sub
#End Region

#Region "Edit Forest"
    Private Sub editForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editForest.Click
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "editForest_Click")
        End Try
    End Sub
#End Region

#Region "Delete Forest"
    Private Sub DeleteForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteForest.Click
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForest_Click")
        End Try
    End Sub
#End Region

#Region "RefreshConnection_Click"
    Private Sub refreshforest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshForestButton.Click

        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub
#End Region

#Region "Connect Forest Click"
    Private Sub ConnectForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectForestButton.Click
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForest_Click")
        End Try
    End Sub
#End Region

#Region "Toggle Frames"
    ''' <summary>
    ''' Shows the panel and header for m_uiCurrentStep, then sets Finish, Next and Back from the
    ''' counter. Entering step 3 is gated by ValidateSQLSettings; on failure the counter goes back
    ''' to 2 and the method returns before the button update.
    ''' </summary>
    Public Sub ToggleFrames()
        Try
            If m_uiCurrentStep = 1 Then
                Me.EmptyPanel.BringToFront()
                Me.HeaderLabel.Text = ""
                Me.HeaderDescriptionLabel.Text = "Welcome to NTFS Security Auditor configuration wizard. The wizard will guide you through the process of configuring NTFS Security Auditor."
            ElseIf m_uiCurrentStep = 3 Then
                ' -- Checking SQL Settings
                If ValidateSQLSettings() Then
                    ' Database creation runs only for SQL and only once per form instance, because
                    ' CreatePreliminarySQLDatabases sets bCreateDatabases to True.
                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) AndAlso (bCreateDatabases) = False Then
                        CreatePreliminarySQLDatabases()
                    End If
                    Me.EnumerationPanel.BringToFront()
                    ' Steps are shown one lower than the counter. At step 3 with a maximum of 4,
                    ' the header reads Step 2 of 3.
                    Me.HeaderLabel.Text = "Step " & m_uiCurrentStep - 1 & " of " & m_uiMaxSteps - 1 & Space(1) & ":" & Space(1) & "Computer Enumeration"
                    Me.HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        Me.NetBrowserRadioButton.Checked = True
                        bIsADSelected = False
                    ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                        Me.ActiveDirectoryRadioButton.Checked = True
                        bIsADSelected = True
                    End If
                Else
                    ' Returning here skips the button code below, so the SQL panel from step 2
                    ' stays in front with the buttons as step 2 left them: Next enabled and Finish
                    ' disabled.
                    m_uiCurrentStep = m_uiCurrentStep - 1
                    Exit Sub
                End If
            ElseIf m_uiCurrentStep = 4 Then
                ' At step 4 with a maximum of 4 the header reads Step 3 of 3, and the check below
                ' enables Finish and disables Next.
                Me.ConnectionManagerPanel.BringToFront()
                Me.HeaderLabel.Text = "Step " & m_uiCurrentStep - 1 & " of " & m_uiMaxSteps - 1 & Space(1) & ":" & Space(1) & "Domain Credentials"
                Me.HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
            ElseIf m_uiCurrentStep = 2 Then
                ' At step 2 the header reads Step 1 of 3. Checking radios here raises their
                ' CheckedChanged handlers, which re-enable the matching SQL controls.
                Me.SqlPanel.BringToFront()
                Me.HeaderLabel.Text = "Step " & m_uiCurrentStep - 1 & " of " & m_uiMaxSteps - 1 & Space(1) & ":" & Space(1) & "Database Settings"
                Me.HeaderDescriptionLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    SqlDatabaseRadioButton.Checked = True
                    If ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                        WindowsAuthRadioButton.Checked = True
                    ElseIf ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                        SqlAuthRadioButton.Checked = True
                        Me.LoadUserCreatedProfiles(Me.SqlUserNameComboBox, ADConnectionManager.SQLServerUserName)
                    End If
                Else
                    MdbDatabaseRadioButton.Checked = True
                End If

            ElseIf bIsADSelected = True AndAlso m_uiCurrentStep = 41 Then
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Else
                    Me.EmptyPanel.BringToFront()
                    Me.EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                Me.HeaderLabel.Text = "Step " & m_uiCurrentStep - 1 & " of " & m_uiMaxSteps - 1 & Space(1) & ":" & Space(1) & "Domain Enumeration Manager"
                Me.HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
            End If

            ' Finish is available only at the last step and Next everywhere else, so with a
            ' maximum of 4 Finish appears only at step 4.
            If m_uiMaxSteps = m_uiCurrentStep Then
                Me.FinishButton.Enabled = True
                Me.NextButton.Enabled = False
            Else
                Me.FinishButton.Enabled = False
                Me.NextButton.Enabled = True
            End If

            ' Back is disabled only on the welcome step, the lower bound that cmdBack_Click also
            ' enforces.
            If m_uiCurrentStep > 1 Then
                Me.BackButton.Enabled = True
            Else
                Me.BackButton.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToggleFrames")
        End Try
    End Sub
#End Region

#Region "cmdNext_Click"
    ''' <summary>
    ''' Advances one step and redraws. Because ToggleFrames disables Next at the maximum, in normal
    ''' use the counter stays between 1 and 4.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click

        Try

            ' The counter is incremented before ToggleFrames runs, which is why a failed step 3
            ' validation inside ToggleFrames has to decrement it again.
            If m_uiCurrentStep >= 1 AndAlso m_uiCurrentStep <= m_uiMaxSteps Then
                m_uiCurrentStep = m_uiCurrentStep + 1
            End If

            ToggleFrames()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdNext_Click")
        End Try

    End Sub
#End Region

#Region "cmdBack_Click"
    ''' <summary>
    ''' Steps back once, never below 1. Going from step 4 to step 3 re-enters the step 3 branch of
    ''' ToggleFrames, so ValidateSQLSettings runs again.
    ''' </summary>
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click

        If m_uiCurrentStep > 1 Then
            m_uiCurrentStep = m_uiCurrentStep - 1
            ToggleFrames()
        End If

    End Sub
#End Region

#Region "Directory Settings"

    ''' <summary>
    ''' Called from Finish. For SQL it writes the settings file, stores the profile, updates
    ''' ADConnectionManager and starts the "SQLDB" process, whose ProcessStart handler runs
    ''' InitializeSQLDB. It then saves the enumeration setting and runs the evaluation checks,
    ''' returning True unless an exception occurs first.
    ''' </summary>
    Public Function CheckSQLSettings() As Boolean
        Dim bCheckValidation As Boolean = False
        Dim strSqlserverName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim bIsNTAuth As Boolean = False
        Dim strPassword As String = String.Empty
        Dim strSQLFilePath As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSqlserverName = Me.SqlServerNameTextBox.Text.Trim()
                strUserName = Me.SqlUserNameComboBox.Text.Trim()
                strPassword = Me.SqlPasswordTextBox.Text.Trim()
                ' The auth mode is taken from the radio at finish time, so a change made after
                ' step 3 is applied here.
                If WindowsAuthRadioButton.Checked Then
                    ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication
                    bIsNTAuth = True
                Else
                    ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication
                End If
                strSQLFilePath = System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
                DatabaseHelper.CheckandCreateDatabaseSettings(strSQLFilePath, "SQL", bIsNTAuth, strSqlserverName, strUserName, ADConnectionManager.EnumerationMode)
                ProfileManagment.AddProfile(strUserName, strPassword)
                ADConnectionManager.SQLServerName = strSqlserverName
                ADConnectionManager.SQLServerUserName = strUserName
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                ' Table creation runs again at finish, even if CreatePreliminarySQLDatabases
                ' already ran at step 3.
                statusupdater.StartProcess(Me, "SQLDB", Nothing) ' -- CREATING SQL SERVER DATABASE
            End If
            ' The enumeration setting is saved for both back ends, after the SQL branch.
            DatabaseHelper.SetEnumerationSetting()
            'CHECK AND UPDATE EVAL DETAILS
            NTFSAuditorCommon.mGlob.CheckEval(False)
            If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                DatabaseHelper.GetAppEvalComputerListCount(DatabaseHelper.giAppEvaluationComputerCount)
            End If

            bCheckValidation = True ' -- ALLOW SETTTINGS TO BE SAVED THEN ONLY APP WILL OPEN
            If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                bCheckValidation = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLSettings")
        End Try
        Return bCheckValidation

    End Function

#End Region

#Region "Create Preliminary SQL Databases"
    ''' <summary>
    ''' Applies the SQL settings from the form and starts the "SQLDB" process so the tables exist
    ''' before the later wizard steps. It does nothing for MDB, and on success it sets
    ''' bCreateDatabases so ToggleFrames will not call it again.
    ''' </summary>
    Public Function CreatePreliminarySQLDatabases() As Boolean
        Dim bCheckValidation As Boolean
        Dim strSqlserverName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim strSQLFilePath As String = String.Empty
        Dim bIsNTAuth As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSqlserverName = Me.SqlServerNameTextBox.Text.Trim()
                strUserName = Me.SqlUserNameComboBox.Text.Trim()
                strPassword = Me.SqlPasswordTextBox.Text.Trim()
                If WindowsAuthRadioButton.Checked Then
                    ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication
                    bIsNTAuth = True
                Else
                    ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication
                End If
                strSQLFilePath = System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
                DatabaseHelper.CheckandCreateDatabaseSettings(strSQLFilePath, "SQL", bIsNTAuth, strSqlserverName, strUserName, ADConnectionManager.EnumerationMode)
                ProfileManagment.AddProfile(strUserName, strPassword)
                ADConnectionManager.SQLServerName = strSqlserverName
                ADConnectionManager.SQLServerUserName = strUserName
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                statusupdater.StartProcess(Me, "SQLDB", Nothing) ' -- CREATING SQL SERVER DATABASE
                ' Set only after StartProcess returns, so an exception before this line leaves the
                ' flag False and a later pass through step 3 tries again.
                bCreateDatabases = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreatePreliminarySQLDatabases")
        End Try
        Return bCheckValidation

    End Function
#End Region

#Region "DialogTabs_Closing"
    ''' <summary>
    ''' Finish saves everything through CheckSQLSettings and then closes with OK, whatever
    ''' CheckSQLSettings returns; closing triggers FormClosed, which persists the startup checkbox.
    ''' </summary>
    Private Sub DialogTabs_Closing(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishButton.Click

        CheckSQLSettings()
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
#End Region

#Region "chkStartup_CheckStateChanged "
    ''' <summary>
    ''' Saves the show-at-startup choice as soon as it changes; FormClosed saves the same value
    ''' again on close.
    ''' </summary>
    Private Sub chkStartup_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowAtStartupCheckBox.CheckStateChanged
        Try
            DatabaseHelper.SetStartupWizardVisibleSetting(Me.ShowAtStartupCheckBox.Checked)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub
#End Region

#Region "dgForest_CellPainting"
    ''' <summary>
    ''' Paints of the forest grid also re-evaluate the buttons, but InvalidateEditItems only looks
    ''' at the connections grid's row count.
    ''' </summary>
    Private Sub dgForest_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ForestGrid.CellPainting
        InvalidateEditItems()
    End Sub
#End Region

    ''' <summary>
    ''' Lets ADConnectionManager enumerate domains from a forest, then reloads the connections grid
    ''' so any domains added appear as rows.
    ''' </summary>
    Private Sub tsbAddForest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddForestButton.Click
        Try
            ADConnectionManager.EnumerateDomainsInForest()
            ADConnectionManager.LoadExistingConnection(Me.ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tsbAddForest_Click")
        End Try
    End Sub

    Private Sub optWinProfile_CheckChanged(sender As Object, e As System.EventArgs) Handles ActiveDirectoryDescriptionLabel.Click

    End Sub

    Private Sub optPasswordProfile_CheckChanged(sender As Object, e As System.EventArgs)

    End Sub
End Class
End Namespace
