' Runs a three-step setup wizard that picks where application data is stored, checks and records
' the chosen SQL Server or Access back end, and sets how computers are enumerated, with extra
' pages for domain credentials and forests. Step 1 is a welcome panel, step 2 the database panel
' and step 3 the enumeration panel. cmdNext_Click and cmdBack_Click only move m_CurrentStep and
' leave all panel, header and button work to ToggleFrames. Entering step 3 runs
' ValidateSQLSettings and drops back to step 2 on failure; on the first success with SQL it also
' calls CreatePreliminarySQLDatabases. Prefilled values come from, and accepted values go back to,
' the shared ADConnectionManager properties, the settings XML written through DatabaseHelper and
' the profiles in ProfileManagment. Finish calls CheckSQLSettings, which starts the "SQLDB" status
' process whose start event runs InitializeSQLDB, then closes the form.
Imports NTFSAuditorCommon
Imports NTFSAuditorManager
Imports System.IO
Imports Pelvera.Office.Application.UI
Imports ReportScheduling


Namespace NTFSAUDITOR
Public Class frmStartupWizard_temp


    'SELECT TRVSETTING NODETAGS
    Public Const MODULE_NAME As String = "NTFS Security AuditorNTFSAUDITOR-Main-frmStartupWizard"
    ''' <summary>
    ''' Compared with node Tag values in trvSettings_AfterSelect; a node whose Tag matches none of
    ''' them leaves the panels and header unchanged.
    ''' </summary>
    Public Const APP_NODE As String = "ntfsauditnode"
    Public Const EMAIL_NODE As String = "emailnode"
    Public Const SQL_NODE As String = "sqlnode"
    Public Const CONNECTION_NODE As String = "connection"
    Public Const ENUMERATION_NODE As String = "enumeration"
    Public Const PROFILE_NODE As String = "profilemanager"
    ''' <summary>
    ''' Tags of the connection toolstrip items that ConMgrOptions_ItemClicked dispatches on; an item
    ''' with any other tag does nothing.
    ''' </summary>
    Public Const NEW_CONNECTION As String = "newconnection"
    Public Const EDIT_CONNECTION As String = "editconnection"
    Public Const DELETE_CONNECTION As String = "deleteconnection"
    Public Const PROPERTIES As String = "properties"
    ''' <summary>
    ''' FOREST_NODE selects the forest page in trvSettings_AfterSelect; adding, editing and deleting
    ''' forests run from their own button Click handlers.
    ''' </summary>
    Public Const FOREST_NODE As String = "forestnode"
    Public Const NEW_FOREST As String = "newforest"
    Public Const EDIT_FOREST As String = "editforest"
    Public Const DELETE_FOREST As String = "deleteforest"

    Private mstrEventId As String = String.Empty
    Private mstrToSelectNodeTag As String = String.Empty
    ''' <summary>
    ''' Declared WithEvents so statusupdater_ProcessStart and statusupdater_ProcessCancel receive
    ''' its events; starting a process named "SQLDB" is what leads to InitializeSQLDB.
    ''' </summary>
    Private WithEvents statusupdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Current wizard step, from 1 to m_TotalSteps once Load has run, and 0 before that. Next adds
    ''' one, Back subtracts one, and ToggleFrames subtracts one again when validation at step 3
    ''' fails.
    ''' </summary>
    Dim m_CurrentStep As Integer = 0
    ''' <summary>
    ''' Every assignment in this form sets 3, so Finish turns on only at step 3. Headers show the
    ''' step and the total each minus one, because step 1 is the welcome page: at step 2 the header
    ''' reads "Step 1 of 2 : Database Settings".
    ''' </summary>
    Dim m_TotalSteps As Integer = 3
    ''' <summary>
    ''' True while Active Directory enumeration is chosen; set by optAD_CheckedChanged and by
    ''' ToggleFrames when it reflects the stored enumeration mode.
    ''' </summary>
    Dim m_bDomainCredentials As Boolean = False
    ''' <summary>
    ''' Backing value for ShowWizard; Load copies it into StartupCheckBox.
    ''' </summary>
    Private mbShowWizard As Boolean
    ''' <summary>
    ''' Becomes True once CreatePreliminarySQLDatabases has started the "SQLDB" process, so going
    ''' back to step 2 and forward to step 3 again, or a re-entrant ToggleFrames at step 3, does not
    ''' start the database creation twice. It resets only with a new form instance.
    ''' </summary>
    Dim mbDBCreated As Boolean = False

    ''' <summary>
    ''' Set by the New overload that takes a Boolean; read in Load to set the initial state of the
    ''' startup check box.
    ''' </summary>
    Public Property ShowWizard() As Boolean
        Get
            Return mbShowWizard
        End Get
        Set(ByVal Value As Boolean)
            mbShowWizard = Value
        End Set
    End Property

    Public Property ToSelectNodeTag() As String
        Get
            Return mstrToSelectNodeTag
        End Get
        Set(ByVal value As String)
            mstrToSelectNodeTag = value
        End Set
    End Property

    Public Property EventId() As String
        Get
            Return mstrEventId
        End Get
        Set(ByVal value As String)
            mstrEventId = value
        End Set
    End Property


    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs)
        Try

        Catch ex As Exception
            ' Err.Number and Err.Description are filled by the runtime from the exception caught
            ' here. This log-and-swallow pattern repeats in every handler, so a failing step
            ' leaves the form as it was at the point of failure and the caller sees only the
            ' default result.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Enables the SQL fields to match SqlDatabaseOption, then writes the chosen back end into
    ''' ADConnectionManager.BackEndDatabase and, for SQL, restores the stored authentication option
    ''' and login name.
    ''' </summary>
    Sub SetDataBaseOptions()
        Try

            ' All five SQL fields follow SqlDatabaseOption first; optSqlAuth_CheckedChanged then
            ' narrows the user name and password boxes so they stay on only under SQL
            ' authentication.
            SqlAuthOption.Enabled = SqlDatabaseOption.Checked
            SqlServerNameBox.Enabled = SqlDatabaseOption.Checked
            WindowsAuthOption.Enabled = SqlDatabaseOption.Checked
            SqlUserNameBox.Enabled = SqlDatabaseOption.Checked
            SqlPasswordBox.Enabled = SqlDatabaseOption.Checked

            ' The lines above turned the user and password boxes on whatever the authentication
            ' mode, so this recomputes them when SQL authentication is selected.
            If SqlAuthOption.Checked = True Then
                optSqlAuth_CheckedChanged(New Object, New System.EventArgs)
            End If


            ' MdbDatabaseOption is tested first; if neither option is checked, BackEndDatabase
            ' keeps whatever value it already had.
            If MdbDatabaseOption.Checked = True Then
                NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            ElseIf SqlDatabaseOption.Checked = True Then
                NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' Any stored mode other than WindowsAuthentication restores the SQL login
                    ' option and puts the saved login name back into the combo.
                    If NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode <> mGlob.AuthenticationMode.WindowsAuthentication Then 'SQL related
                        SqlAuthOption.Checked = True
                        SqlUserNameBox.Text = NTFSAuditorCommon.ADConnectionManager.SQLServerUserName
                    Else
                        WindowsAuthOption.Checked = True
                    End If
                    ' Called after the authentication option may have changed, so the user and
                    ' password boxes match the restored mode.
                    optSqlAuth_CheckedChanged(New Object, New System.EventArgs)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetDataBaseOptions")
        End Try
    End Sub

    ''' <summary>
    ''' Closing here raises FormClosed, which clears the wizard menu check on the main form.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles CancelButton.Click
        Try
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Cancel_Button_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Runs whenever the form regains focus, so the edit, delete and connect buttons follow any
    ''' rows added or removed in the grids meanwhile.
    ''' </summary>
    Private Sub frmStartupWizard_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        InvalidateEditItems()
    End Sub


    Private Sub frmStartupWizard_CausesValidationChanged(sender As Object, e As System.EventArgs) Handles Me.CausesValidationChanged

    End Sub


    ''' <summary>
    ''' Pairs with Load, which sets this menu check; together they keep the main form's wizard menu
    ''' item checked while this form is open.
    ''' </summary>
    Private Sub frmStartupWizard_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        My.Forms.MainForm.mnuWizard.Checked = False
    End Sub


    ''' <summary>
    ''' Fills the form from the stored settings, then puts the wizard on step 1. The order matters:
    ''' the connections grid is filled before InvalidateEditItems reads its row count, and the
    ''' profile combo is filled before the authentication option and login name are set.
    ''' </summary>
    Private Sub frmStartupWizard_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Dim ProfileName As String = String.Empty
        Dim Description As String = String.Empty
        Try
            My.Forms.MainForm.mnuWizard.Checked = True
            ' If this differs from the box's current state it raises CheckStateChanged, and
            ' chkStartup_CheckStateChanged then stores the value through
            ' DatabaseHelper.SetStartupWizardVisibleSetting.
            If ShowWizard = True Then
                StartupCheckBox.Checked = True
            Else
                StartupCheckBox.Checked = False
            End If


            ' The status of existing bindings is shown before the connections grid is filled, and
            ' only under Active Directory enumeration.
            If (NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory) Then
                NTFSAuditorCommon.ADConnectionManager.ShowStatusForExistingBindings()
            End If

            ' statusupdater_ProcessStart acts only on "SQLDB", so starting "Load" switches the
            ' progress display to marquee style without any database work.
            statusupdater.StartProcess(Me, "Load", Nothing)
            NTFSAuditorCommon.ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
            InvalidateEditItems()
            ' Puts every stored profile name in the login combo, adds the saved SQL login if it is
            ' not among them, and selects it. That selection fills the password box through
            ' cboSQLUserName_SelectedIndexChanged when a stored profile matches.
            LoadUserCreatedProfiles(SqlUserNameBox, NTFSAuditorCommon.ADConnectionManager.SQLServerUserName)
            SqlServerNameBox.Text = NTFSAuditorCommon.ADConnectionManager.SQLServerName
            ' Checking SqlAuthOption raises optSqlAuth_CheckedChanged, which enables the user and
            ' password boxes only if SqlDatabaseOption is also checked; the login name is set
            ' after that.
            If NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode <> mGlob.AuthenticationMode.WindowsAuthentication Then 'SQL related
                SqlAuthOption.Checked = True
                SqlUserNameBox.Text = NTFSAuditorCommon.ADConnectionManager.SQLServerUserName
            Else
                WindowsAuthOption.Checked = True
            End If
            ' Step 1 layout: only Next and Cancel are usable, RootPanel's first pane is collapsed
            ' and SubPanel's is shown; step 2 in ToggleFrames swaps the two.
            m_CurrentStep = 1
            EmptyPanel.BringToFront()
            BackButton.Enabled = False
            NextButton.Enabled = True
            FinishButton.Enabled = False
            CancelButton.Enabled = True
            RootPanel.Panel1Collapsed = True
            SubPanel.Panel1Collapsed = False


            If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                m_TotalSteps = 3
            Else
                m_TotalSteps = 3
            End If

            ' With the step at 1 this repeats the layout above and recomputes Next, Finish and
            ' Back from m_CurrentStep and m_TotalSteps.
            ToggleFrames()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConfigurationSettings_Load")
        End Try
    End Sub
    ''' <summary>
    ''' Turns on the edit, delete and connect controls of each grid only when that grid has at least
    ''' one row. It runs from Load, Activated and every CellPainting of both grids; the handlers
    ''' behind these buttons still check for a selected row themselves.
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
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")
        End Try
    End Sub

#Region " trvSettings Tree-View Event "

    ''' <summary>
    ''' Switches the panel in front and the header texts to match the selected tree node, using the
    ''' node's Tag. Several branches also copy stored settings into option buttons, and those
    ''' assignments can raise their CheckedChanged handlers.
    ''' </summary>
    Private Sub trvSettings_AfterSelect(sender As System.Object, e As System.Windows.Forms.TreeViewEventArgs)
        Try
            If e.Node.Tag = APP_NODE Then
                EmptyPanel.BringToFront()
                EmptyDetailsLabel.Text = "Select a setting from the list of settings to configure."
                HeaderLabel.Text = "Welcome to NTFS Security Auditor configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf e.Node.Tag = EMAIL_NODE Then
                HeaderLabel.Text = "E-mail Settings"
                HeaderDescriptionLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
            ElseIf e.Node.Tag = PROFILE_NODE Then
                HeaderLabel.Text = "User Connection Profiles"
                HeaderDescriptionLabel.Text = "NTFS Security Auditor can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
                ' Starts the "Load" status process, which only shows progress because ProcessStart
                ' ignores that name.
                statusupdater.StartProcess(Me, "Load", Nothing)
            ElseIf e.Node.Tag = ENUMERATION_NODE Then
                pnlEnumeration.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                ' Setting either option to a new value raises optAD_CheckedChanged, which writes
                ' the mode back to ADConnectionManager and calls ToggleFrames; if the option is
                ' already checked, no event fires.
                If (NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService) Then
                    BrowserOption.Checked = True
                ElseIf (NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory) Then
                    AdOption.Checked = True
                End If
                DatabaseHelper.InitializeEnumSettings()
            ElseIf e.Node.Tag = CONNECTION_NODE Then

                ' The credentials grid is offered only under Active Directory enumeration;
                ' otherwise the empty panel explains why.
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    ConnectionManagerPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()
                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                HeaderLabel.Text = "Domain Credentials"
                HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
            ElseIf e.Node.Tag = SQL_NODE Then
                SqlPanel.BringToFront()
                HeaderLabel.Text = "Database Settings"
                HeaderDescriptionLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                ' Copies the stored back end and authentication mode into the options; under SQL
                ' authentication the profile combo is reloaded so the stored login and its
                ' password come back.
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    SqlDatabaseOption.Checked = True
                    If NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication Then
                        WindowsAuthOption.Checked = True
                    ElseIf NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication Then
                        SqlAuthOption.Checked = True
                        LoadUserCreatedProfiles(SqlUserNameBox, NTFSAuditorCommon.ADConnectionManager.SQLServerUserName)
                    End If
                Else
                    MdbDatabaseOption.Checked = True
                End If

            ElseIf e.Node.Tag = FOREST_NODE Then

                ForestPanel.BringToFront()
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    ForestPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()
                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                HeaderLabel.Text = "Domain Enumeration Manager"
                HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvSettings_AfterSelect")
        End Try
    End Sub

    ''' <summary>
    ''' At step 1 puts the welcome panel in front and restores its header texts.
    ''' </summary>
    Public Sub SetPanelDescription()
        Try
            If m_CurrentStep = 1 Then
                EmptyPanel.BringToFront()
                HeaderLabel.Text = "Welcome to NTFS Security Auditor configuration settings"
                HeaderDescriptionLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf m_CurrentStep = 1 Then
                pnlEnumeration.BringToFront()
                HeaderLabel.Text = "Computer Enumeration"
                HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPanelDescription")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Checks only the shape of an address: trimmed text with exactly one "@" that is neither first
    ''' nor last, no leading or trailing dot and no "..", a dot somewhere after the "@", no hyphen
    ''' right after it and no dot right before it. Null or empty input returns False.
    ''' </summary>
    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean

        Dim bIsvalidMail As Boolean = False
        Dim arrSplit() As String = {}
        Try
            ' bIsvalidMail starts False and is set True only at the end, so every early Return and
            ' any exception leave the result False once Finally copies it.
            If Not String.IsNullOrEmpty(EmailAddress) Then
                EmailAddress = EmailAddress.Trim()
                If (Not EmailAddress.Contains("@")) Then
                    Return False
                End If
                If EmailAddress.StartsWith(".") Then
                    Return False
                End If
                If EmailAddress.EndsWith(".") Then
                    Return False
                End If
                If EmailAddress.Contains("..") Then
                    Return False
                End If
                If EmailAddress.StartsWith("@") Then
                    Return False
                End If
                If EmailAddress.EndsWith("@") Then
                    Return False
                End If
                ' The earlier checks guarantee an "@" that is neither first nor last, so the split
                ' has at least two parts and arrSplit(1) always exists; two "@" signs give an
                ' upper bound of 2 and fail just below.
                arrSplit = EmailAddress.Split("@"c)
                If arrSplit.GetUpperBound(0) > 1 Then
                    Return False
                End If
                If Not arrSplit(1).Contains(".") Then
                    Return False
                End If
                If arrSplit(1).StartsWith("-") Then
                    Return False
                End If
                If arrSplit(0).EndsWith(".") Then
                    Return False
                End If

                bIsvalidMail = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsValidMailAddress")
            bIsvalidMail = False
        Finally
            IsValidMailAddress = bIsvalidMail
        End Try

    End Function


    ''' <summary>
    ''' Runs when a "SQLDB" process starts. It checks or creates the starting tables for the current
    ''' back end, SQL Server or Access. Any other value only posts the status messages.
    ''' </summary>
    Public Sub InitializeSQLDB()
        ' Runs inside statusupdater_ProcessStart, so these messages go to the progress display
        ' started under the name "SQLDB".
        statusupdater.OnProcessStatusUpdate("Creating databases.....")
        Dim dhObj As DataHandler = New NTFSAuditorManager.DataHandler
        ' The SQL branch also checks the EvalSettings table; the Access branch first points the
        ' data handler at the path from mGlob.CurrentPath("", True) and checks three tables there.
        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            dhObj.CheckSQLDBTables("DomainList")
            dhObj.CheckSQLDBTables("DomainList")
            dhObj.CheckSQLDBTables("Filter")
            dhObj.CheckSQLDBTables("TempScheduleInfo")
            dhObj.CheckSQLDBTables("EvalSettings")
            statusupdater.OnProcessStatusUpdate("Finishing database creation.....")
        ElseIf NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            dhObj.GStr_Path = mGlob.CurrentPath("", True)
            dhObj.CheckDb("DomainList")
            dhObj.CheckDb("Filter")
            dhObj.CheckDb("TempScheduleInfo")
        End If
        statusupdater.OnProcessStatusUpdate("Checking evaluation status.....")
    End Sub


    ''' <summary>
    ''' Makes sure the profile XML file exists before appending: a missing file is first written
    ''' from an empty dataset named NTFSAUDITORPROFILE, so CreateProfileXMLFile always has a file to
    ''' read.
    ''' </summary>
    Private Sub CheckandCreateProfileSettings(ByVal strFilePath As String, ByVal strProfileName As String, _
                                        ByVal strProfileDesc As String)
        Dim objProfileDS As DataSet = New DataSet("NTFSAUDITORPROFILE")
        Try
            If Not File.Exists(strFilePath) Then
                objProfileDS.WriteXml(strFilePath)
            End If
            CreateProfileXMLFile(strFilePath, strProfileName, strProfileDesc)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateProfileSettings")
        Finally
            objProfileDS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends one profile row and rewrites the whole file. A file holding only the empty dataset
    ''' reads back with no tables, so the first call builds the "Profile Details" table with its two
    ''' columns; later calls add to Tables(0) by column position. Names are not checked for
    ''' duplicates, so the same name can end up in several rows.
    ''' </summary>
    Private Sub CreateProfileXMLFile(ByVal strFilePath As String, ByVal strProfileName As String, _
                                     ByVal strProfileDesc As String)
        Dim objProfileDS As DataSet = New DataSet("NTFSAUDITORPROFILE")
        Try
            Dim objProfileDR As DataRow
            objProfileDS.ReadXml(strFilePath)
            If objProfileDS.Tables.Count <= 0 Then
                Dim objProfile As DataTable = New DataTable("Profile Details")
                objProfile.Columns.Add("Profile Name")
                objProfile.Columns.Add("Description")
                objProfileDR = objProfile.NewRow()
                objProfileDR(0) = strProfileName
                objProfileDR(1) = strProfileDesc
                objProfile.Rows.Add(objProfileDR)
                objProfileDR = Nothing
                If Not objProfileDS.Tables.Contains(objProfile.TableName) Then
                    objProfileDS.Tables.Add(objProfile)
                End If
                objProfile = Nothing
            Else
                Dim objProfileNewDR As DataRow = objProfileDS.Tables(0).NewRow()
                objProfileNewDR(0) = strProfileName
                objProfileNewDR(1) = strProfileDesc
                objProfileDS.Tables(0).Rows.Add(objProfileNewDR)
                objProfileNewDR = Nothing
            End If
            objProfileDS.AcceptChanges()
            objProfileDS.WriteXml(strFilePath)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateProfileXMLFile")
        Finally
            objProfileDS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Description of the first row whose Profile Name matches, or an empty string when
    ''' the file is missing, has no tables or has no match. The name goes through
    ''' DatabaseHelper.Quotes before it is placed in the Select filter. If the file has tables but
    ''' none named "Profile Details", the lookup throws, the error is logged and the empty string is
    ''' returned.
    ''' </summary>
    Public Function FindDescription(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim strDescription As String = String.Empty
        Dim objProfileDS As DataSet = New DataSet("NTFSAUDITORPROFILE")
        Try
            If File.Exists(FilePath) Then
                Dim objProfileDR As DataRow
                Dim objFilteredRows() As DataRow
                objProfileDS.ReadXml(FilePath)
                If objProfileDS.Tables.Count > 0 Then
                    objFilteredRows = objProfileDS.Tables("Profile Details").Select("[Profile Name]=" + DatabaseHelper.Quotes(ProfileName))
                    For Each objProfileDR In objFilteredRows
                        strDescription = objProfileDR("Description").ToString()
                        ' When CreateProfileXMLFile has stored a name more than once, only the
                        ' first row's description is returned.
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDescription")
        End Try
        FindDescription = strDescription
    End Function


    ''' <summary>
    ''' Removes every row whose Profile Name matches and rewrites the file, even when nothing
    ''' matched. Select returns its own array of rows, so removing them from the table inside the
    ''' loop does not disturb the loop.
    ''' </summary>
    Public Function RemoveProfileDetails(ByVal ProfileName As String, ByVal FilePath As String) As String
        Dim strDescription As String = String.Empty
        Dim objProfileDS As DataSet = New DataSet("NTFSAUDITORPROFILE")
        Try
            If File.Exists(FilePath) Then
                Dim objProfileDR As DataRow
                Dim objFilteredRows() As DataRow
                objProfileDS.ReadXml(FilePath)
                If objProfileDS.Tables.Count > 0 Then
                    objFilteredRows = objProfileDS.Tables("Profile Details").Select("[Profile Name]=" + DatabaseHelper.Quotes(ProfileName))
                    For Each objProfileDR In objFilteredRows
                        objProfileDS.Tables("Profile Details").Rows.Remove(objProfileDR)
                        objProfileDS.AcceptChanges()
                    Next
                    objProfileDS.WriteXml(FilePath)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveProfileDetails")
        End Try
        RemoveProfileDetails = strDescription
    End Function

    ''' <summary>
    ''' Handles both enumeration options: writes the checked one into
    ''' ADConnectionManager.EnumerationMode, sets m_bDomainCredentials, and enables
    ''' ConnectionManagerPanel only for Active Directory. When neither is checked, the mode and
    ''' flags keep their values. The closing ToggleFrames call means that at step 3 each change
    ''' re-runs ValidateSQLSettings, and a failed validation moves the wizard back to step 2.
    ''' </summary>
    Private Sub optAD_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles AdOption.CheckedChanged, BrowserOption.CheckedChanged
        Dim stat As String = String.Empty
        Try

            If BrowserOption.Checked = True Then
                NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
                stat = "Browser Service"
                m_TotalSteps = 3
                m_bDomainCredentials = False
                ' Finish and Next are never on together: with three steps, Finish is on and Next
                ' off only at step 3.
                If m_TotalSteps = m_CurrentStep Then
                    FinishButton.Enabled = True
                    NextButton.Enabled = False
                Else
                    FinishButton.Enabled = False
                    NextButton.Enabled = True
                End If
            ElseIf AdOption.Checked = True Then
                NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
                stat = "Active Directory"
                m_bDomainCredentials = True
                m_TotalSteps = 3
                If m_TotalSteps = m_CurrentStep Then
                    FinishButton.Enabled = True
                    NextButton.Enabled = False
                Else
                    FinishButton.Enabled = False
                    NextButton.Enabled = True
                End If
            End If
            ConnectionManagerPanel.Enabled = AdOption.Checked
            ToggleFrames()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optAD_CheckedChanged")
        End Try
    End Sub

#Region " Connection Manager "

    ''' <summary>
    ''' Edit and delete act on the first selected row of ConnectionsGrid, identified by its
    ''' DomainName cell; with no rows or no selection they do nothing. ADConnectionManager does the
    ''' adding, editing and deleting against the grid passed in.
    ''' </summary>
    Private Sub ConMgrOptions_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ConnectionOptions.ItemClicked
        Try
            If e.ClickedItem.Tag = NEW_CONNECTION Then
                NTFSAuditorCommon.ADConnectionManager.MakeNewConnection(ConnectionsGrid)
            ElseIf e.ClickedItem.Tag = EDIT_CONNECTION Then
                If ConnectionsGrid.Rows.Count > 0 AndAlso ConnectionsGrid.SelectedRows.Count > 0 Then
                    Dim strDomainName As String = ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString()
                    NTFSAuditorCommon.ADConnectionManager.EditExistingConnection(strDomainName, ConnectionsGrid)
                End If
            ElseIf e.ClickedItem.Tag = PROPERTIES Then
            ElseIf e.ClickedItem.Tag = DELETE_CONNECTION Then
                If (ConnectionsGrid.Rows.Count > 0 AndAlso ConnectionsGrid.SelectedRows.Count > 0) Then
                    Dim strDomainName As String = ConnectionsGrid.SelectedRows(0).Cells("DomainName").Value.ToString()
                    NTFSAuditorCommon.ADConnectionManager.DeleteConnectionEntry(strDomainName, ConnectionsGrid)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConMgrOptions_ItemClicked")
        End Try
    End Sub


    Private Sub RefreshConnection_Click(sender As Object, e As System.EventArgs) Handles RefreshConnectionsButton.Click
        Try
            NTFSAuditorCommon.ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Runs the "LDAPCONNECTION" status process for the grid, then reloads ConnectionsGrid through
    ''' LoadExistingConnection.
    ''' </summary>
    Private Sub Connect_Click(sender As Object, e As System.EventArgs) Handles ConnectButton.Click
        Try
            Dim strProcessName As String = "LDAPCONNECTION"
            NTFSAuditorCommon.ADConnectionManager.ShowProcessStatus(strProcessName, ConnectionsGrid)
            NTFSAuditorCommon.ADConnectionManager.LoadExistingConnection(ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Connect_Click")
        End Try
    End Sub


    Private Sub statusupdater_ProcessCancel(sender As Object, e As ProcessCancelEventArgs) Handles statusupdater.ProcessCancel

    End Sub

    ''' <summary>
    ''' Every process started through statusupdater gets marquee style; only "SQLDB" does any work,
    ''' and that work runs inside this event handler.
    ''' </summary>
    Private Sub statusupdater_ProcessStart(sender As Object, e As ProcessStartEventArgs) Handles statusupdater.ProcessStart
        statusupdater.MarqueeStyle = True
        Dim strProcessName As String = e.ProcessName
        Select Case strProcessName
            Case "SQLDB"
                InitializeSQLDB()
        End Select
    End Sub

#End Region


#Region " Forest Manager "


    ''' <summary>
    ''' CellPainting fires for each cell on each repaint, so this runs often; it only resets Enabled
    ''' flags.
    ''' </summary>
    Private Sub connections_Changed(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ConnectionsGrid.CellPainting
        InvalidateEditItems()
    End Sub


    Private Sub StartupWizard_Activated(sender As Object, e As System.EventArgs)

    End Sub

    Private Sub chkShowTip_CheckStateChanged(sender As Object, e As System.EventArgs)
        Try
            DatabaseHelper.SetStartupWizardVisibleSetting(StartupCheckBox.Checked)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Does anything only at step 3 and returns False at any other step. For SQL it probes the
    ''' server first and saves settings only after the probe succeeds; for Access it writes the
    ''' settings and always succeeds. Empty required fields show a warning tip on the offending box
    ''' and return False. ToggleFrames uses the result to decide whether step 3 is kept.
    ''' </summary>
    Public Function ValidateSQLSettings() As Boolean
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim bIsWindowsAuth As Boolean = False
        Dim strSQLUserPassword As String = String.Empty
        Dim bValidate As Boolean = False
        Dim strFilePath As String = String.Empty
        Try
            If m_CurrentStep = 3 Then
                ' The settings file that every DatabaseHelper.CheckandCreateDatabaseSettings call
                ' in this form writes, under the Settings folder from mGlob.CurrentPath.
                strFilePath = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
                If SqlDatabaseOption.Checked = True Then
                    strSQLServerName = SqlServerNameBox.Text.Trim()
                    strSQLUserName = SqlUserNameBox.Text.Trim()
                    strSQLUserPassword = SqlPasswordBox.Text.Trim()
                    If Not String.IsNullOrEmpty(strSQLServerName) Then
                        If SqlAuthOption.Checked = True Then
                            If Not String.IsNullOrEmpty(strSQLUserName) Then
                                If Not String.IsNullOrEmpty(strSQLUserPassword) Then
                                    bIsWindowsAuth = False
                                    ' The probe uses a database name built from a fixed prefix and
                                    ' the local computer name, with 1 on this SQL-login path and 0
                                    ' on the Windows path below.
                                    If DatabaseHelper.CheckSQLExistence(strSQLServerName, "NTFSSecurityAuditor-" + My.Computer.Name, 1, strSQLUserName, strSQLUserPassword) Then
                                        DatabaseHelper.CheckandCreateDatabaseSettings(strFilePath, "SQL", bIsWindowsAuth, strSQLServerName, strSQLUserName, NTFSAuditorCommon.ADConnectionManager.EnumerationMode)
                                        ' The login and password go to the profile store, and the
                                        ' password copied into ADConnectionManager is read back
                                        ' from that store rather than from the text box.
                                        ProfileManagment.AddProfile(strSQLUserName, strSQLUserPassword)
                                        NTFSAuditorCommon.ADConnectionManager.SQLServerName = strSQLServerName
                                        NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = strSQLUserName
                                        NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strSQLUserName)
                                        ' The other methods treat any mode other than
                                        ' WindowsAuthentication as SQL authentication.
                                        NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                                        NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                                        bValidate = True
                                    End If
                                Else
                                    DatabaseHelper.ShowTip(ToolTipPrimary, "For SQL authentication, password should not be empty.", SqlPasswordBox, "Invalid", ToolTipIcon.Warning)
                                    DatabaseHelper.ShowTip(ToolTipPrimary, "For SQL authentication, password should not be empty.", SqlPasswordBox, "Invalid", ToolTipIcon.Warning)
                                End If
                            Else
                                DatabaseHelper.ShowTip(ToolTipPrimary, "Enter user name.", SqlUserNameBox, "Invalid", ToolTipIcon.Warning)
                                DatabaseHelper.ShowTip(ToolTipPrimary, "Enter user name.", SqlUserNameBox, "Invalid", ToolTipIcon.Warning)
                            End If
                        Else
                            ' Windows authentication needs only the server name; the user name and
                            ' password boxes are read but not stored in ADConnectionManager on
                            ' this path.
                            bIsWindowsAuth = True
                            If DatabaseHelper.CheckSQLExistence(strSQLServerName, "NTFSSecurityAuditor-" + My.Computer.Name, 0, strSQLUserName, strSQLUserPassword) Then
                                DatabaseHelper.CheckandCreateDatabaseSettings(strFilePath, "SQL", bIsWindowsAuth, strSQLServerName, strSQLUserName, NTFSAuditorCommon.ADConnectionManager.EnumerationMode)
                                NTFSAuditorCommon.ADConnectionManager.SQLServerName = strSQLServerName
                                NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
                                NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                                bValidate = True
                            End If
                        End If
                    Else
                        DatabaseHelper.ShowTip(ToolTipPrimary, "Enter SQL server name.", SqlServerNameBox, "Invalid", ToolTipIcon.Warning)
                        DatabaseHelper.ShowTip(ToolTipPrimary, "Enter SQL server name.", SqlServerNameBox, "Invalid", ToolTipIcon.Warning)
                    End If
                Else
                    ' Access needs no probe: the server and user text are still written to the
                    ' file as typed, with the authentication flag taken from WindowsAuthOption.
                    strSQLServerName = SqlServerNameBox.Text.Trim()
                    strSQLUserName = SqlUserNameBox.Text.Trim()
                    strSQLUserPassword = SqlPasswordBox.Text.Trim()
                    If WindowsAuthOption.Checked = True Then
                        bIsWindowsAuth = True
                    Else
                        bIsWindowsAuth = False
                    End If
                    DatabaseHelper.CheckandCreateDatabaseSettings(strFilePath, "MDB", bIsWindowsAuth, strSQLServerName, strSQLUserName, NTFSAuditorCommon.ADConnectionManager.EnumerationMode)
                    NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                    bValidate = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateSQLSettings")
        End Try
        ValidateSQLSettings = bValidate
    End Function

    ''' <summary>
    ''' The boxes are on only when both SqlDatabaseOption and SqlAuthOption are checked; SQL with
    ''' Windows authentication, or Access, turns both off.
    ''' </summary>
    Private Sub optSqlAuth_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles SqlAuthOption.CheckedChanged
        Try
            SqlUserNameBox.Enabled = IIf(SqlDatabaseOption.Checked, IIf(SqlAuthOption.Checked, True, False), False)
            SqlPasswordBox.Enabled = IIf(SqlDatabaseOption.Checked, IIf(SqlAuthOption.Checked, True, False), False)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optSqlAuth_CheckedChanged")
        End Try
    End Sub


    ''' <summary>
    ''' Reads the "SQLProfile Details" table and copies the server name, Windows flag and user name
    ''' from rows with a non-empty server name into the ByRef arguments. The loop does not stop
    ''' early, so the last such row wins. When the file is missing or has no tables, the arguments
    ''' keep the caller's values; SQLISWINDOWS text that CBool cannot convert throws, is logged, and
    ''' leaves the arguments partly filled.
    ''' </summary>
    Public Function FindSQLServerDetails(ByVal strFilePath As String, ByRef strSQLServerName As String, ByRef IsWindows As Boolean, ByRef strSQLUserName As String) As String
        Dim strSQLPassword As String = String.Empty
        Dim objProfileDS As DataSet = New DataSet("SQLPROFILE")
        Try
            If File.Exists(strFilePath) Then
                Dim objProfileDR As DataRow
                Dim objFilteredRows() As DataRow
                objProfileDS.ReadXml(strFilePath)
                If objProfileDS.Tables.Count > 0 Then
                    objFilteredRows = objProfileDS.Tables("SQLProfile Details").Select("[SQLServerName]<>''")
                    For Each objProfileDR In objFilteredRows
                        strSQLServerName = objProfileDR("SQLServerName").ToString()
                        IsWindows = CBool(objProfileDR("SQLISWINDOWS").ToString())
                        strSQLUserName = objProfileDR("SQLUserName").ToString()
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindSQLServerDetails")
        End Try
        FindSQLServerDetails = strSQLPassword
    End Function

    ''' <summary>
    ''' Follows the same enabling rules as SetDataBaseOptions but does not write BackEndDatabase.
    ''' The stored authentication option is restored only if the stored back end is already SQL, so
    ''' switching to SQL for the first time leaves the authentication options as they are.
    ''' </summary>
    Private Sub optMDBDatabase_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles MdbDatabaseOption.CheckedChanged, SqlDatabaseOption.CheckedChanged
        Try
            SqlAuthOption.Enabled = SqlDatabaseOption.Checked
            SqlServerNameBox.Enabled = SqlDatabaseOption.Checked
            WindowsAuthOption.Enabled = SqlDatabaseOption.Checked
            SqlUserNameBox.Enabled = SqlDatabaseOption.Checked
            SqlPasswordBox.Enabled = SqlDatabaseOption.Checked
            If SqlAuthOption.Checked = True Then
                optSqlAuth_CheckedChanged(sender, e)
            End If
            If MdbDatabaseOption.Checked = True Then
            ElseIf SqlDatabaseOption.Checked = True Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    If NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode <> mGlob.AuthenticationMode.WindowsAuthentication Then 'SQL related
                        SqlAuthOption.Checked = True
                        SqlUserNameBox.Text = NTFSAuditorCommon.ADConnectionManager.SQLServerUserName
                    Else
                        WindowsAuthOption.Checked = True
                    End If
                    optSqlAuth_CheckedChanged(sender, e)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optMDBDatabase_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the combo from ProfileManagment.GetProfiles and makes sure strUserNameToFind is in
    ''' it, appending it at the end when it is absent or there are no profiles, then selects it.
    ''' FindStringExact ignores case, so "Admin" is found for a stored "admin" and not added twice.
    ''' The selection raises SelectedIndexChanged, which fills the password box from the stored
    ''' profile.
    ''' </summary>
    Public Sub LoadUserCreatedProfiles(ByRef cboUserName As ComboBox, ByVal strUserNameToFind As String)
        Dim arrProfiles As List(Of String) = New List(Of String)()
        Dim nFoundIndex As Integer = 0

        Try
            cboUserName.Items.Clear()
            arrProfiles = ProfileManagment.GetProfiles()
            cboUserName.Items.AddRange(arrProfiles.ToArray())

            If cboUserName.Items.Count > 0 Then
                nFoundIndex = cboUserName.FindStringExact(strUserNameToFind)

                If nFoundIndex = -1 Then
                    cboUserName.Items.Add(strUserNameToFind)
                End If
            Else
                cboUserName.Items.Add(strUserNameToFind)
            End If

            If cboUserName.Items.Count > 0 Then
                Dim nIndexToSelect As Integer = 0
                nIndexToSelect = cboUserName.FindStringExact(strUserNameToFind)
                cboUserName.SelectedIndex = nIndexToSelect
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the password from the stored profile when the chosen name has one and clears it
    ''' otherwise; an empty combo text leaves the password box untouched.
    ''' </summary>
    Private Sub cboSQLUserName_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles SqlUserNameBox.SelectedIndexChanged
        Try
            If Not String.IsNullOrEmpty(SqlUserNameBox.Text) Then
                If ProfileManagment.IsProfileExists(SqlUserNameBox.Text) = True Then
                    SqlPasswordBox.Text = String.Empty

                    SqlPasswordBox.Text = ProfileManagment.GetPasswordForProfile(SqlUserNameBox.Text)
                Else
                    SqlPasswordBox.Text = String.Empty
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboSQLUserName_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the settings file straight from the form, without probing the server as
    ''' ValidateSQLSettings does. Any state other than MdbDatabaseOption checked is saved as "SQL",
    ''' and the user name is passed only for SQL authentication: SQL with Windows authentication
    ''' saves ("SQL", True, server, ""), and Access with SqlDatabaseOption unchecked saves ("MDB",
    ''' False, "", "").
    ''' </summary>
    Public Sub UpdateDatabaseSettings()
        Dim strDatabase As String = String.Empty
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim bIsWindowsAuth As Boolean = False
        Try
            If MdbDatabaseOption.Checked = True Then
                strDatabase = "MDB"
            Else
                strDatabase = "SQL"
            End If
            If SqlDatabaseOption.Checked = True Then
                strSQLServerName = SqlServerNameBox.Text.Trim()
                If WindowsAuthOption.Checked Then
                    bIsWindowsAuth = True
                Else
                    bIsWindowsAuth = False
                    strSQLUserName = SqlUserNameBox.Text.Trim()
                End If
            End If
            DatabaseHelper.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), strDatabase, bIsWindowsAuth, strSQLServerName, strSQLUserName, NTFSAuditorCommon.ADConnectionManager.EnumerationMode)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateDatabaseSettings")
        End Try
    End Sub


    ''' <summary>
    ''' Adding a forest is handed to ADConnectionManager together with ForestGrid.
    ''' </summary>
    Private Sub newforest_Click(sender As Object, e As System.EventArgs) Handles newforest.Click
        Try
            NTFSAuditorCommon.ADConnectionManager.MakeNewForestConnection(ForestGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "newforest_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Edit and delete act on the first selected ForestGrid row, identified by its forestDCName
    ''' cell; without a row and a selection nothing happens.
    ''' </summary>
    Private Sub editForest_Click(sender As Object, e As System.EventArgs) Handles editForest.Click
        Try
            If ForestGrid.Rows.Count > 0 AndAlso ForestGrid.SelectedRows.Count > 0 Then
                Dim strForestName As String = ForestGrid.SelectedRows(0).Cells("forestDCName").Value.ToString()
                NTFSAuditorCommon.ADConnectionManager.EditExistingForestConnection(strForestName, ForestGrid)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "editForest_Click")
        End Try
    End Sub

    Private Sub DeleteForest_Click(sender As Object, e As System.EventArgs) Handles DeleteForest.Click
        Try
            If ForestGrid.Rows.Count > 0 AndAlso ForestGrid.SelectedRows.Count > 0 Then
                Dim strDCName As String = ForestGrid.SelectedRows(0).Cells("forestDCName").Value.ToString()
                NTFSAuditorCommon.ADConnectionManager.DeleteForestConnectionEntry(strDCName, ForestGrid)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForest_Click")
        End Try
    End Sub


    Private Sub RefreshForest_Click(sender As Object, e As System.EventArgs) Handles RefreshForestButton.Click
        Try
            NTFSAuditorCommon.ADConnectionManager.LoadExistingForestConnection(ForestGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Same pattern as Connect_Click, with the "LDAPFORESTCONNECTION" process and ForestGrid.
    ''' </summary>
    Private Sub ConnectForest_Click(sender As Object, e As System.EventArgs) Handles ConnectForestButton.Click
        Try
            Dim strProcessName As String = "LDAPFORESTCONNECTION"
            NTFSAuditorCommon.ADConnectionManager.ShowProcessStatus(strProcessName, ForestGrid)
            NTFSAuditorCommon.ADConnectionManager.LoadExistingForestConnection(ForestGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForest_Click")
        End Try
    End Sub


#End Region

#Region " Toggle Button Click Events "

    ''' <summary>
    ''' Maps m_CurrentStep to a panel, header texts and button states. Step 3 is kept only after
    ''' ValidateSQLSettings succeeds; otherwise the step is put back to 2. The Next, Finish and Back
    ''' updates at the end run for every step that gets that far.
    ''' </summary>
    Public Sub ToggleFrames()
        Try

            If m_CurrentStep = 1 Then
                EmptyPanel.BringToFront()
                RootPanel.Panel1Collapsed = True
                SubPanel.Panel1Collapsed = False
            ElseIf m_CurrentStep = 3 Then
                ' On failure the step goes back to 2 and Exit Sub skips the button updates below,
                ' so they keep their step 2 state with Next on, and the database panel stays in
                ' front.
                If ValidateSQLSettings() Then
                    ' CreatePreliminarySQLDatabases runs before the option assignments below, so
                    ' mbDBCreated is already True if those assignments raise optAD_CheckedChanged
                    ' and re-enter this method at step 3.
                    If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL AndAlso (Not mbDBCreated) Then
                        CreatePreliminarySQLDatabases()
                    End If
                    pnlEnumeration.BringToFront()
                    ' At step 3 of 3 this reads "Step 2 of 2 : Computer Enumeration".
                    HeaderLabel.Text = "Step " + (m_CurrentStep - 1).ToString() + " of " + (m_TotalSteps - 1).ToString() + Space(1) + ":" + Space(1) + "Computer Enumeration"
                    HeaderDescriptionLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                    ' Setting the option that matches the stored mode raises optAD_CheckedChanged
                    ' only when that option was not already checked.
                    If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then 'BROWSER SERVICE
                        BrowserOption.Checked = True
                        m_bDomainCredentials = False
                        m_TotalSteps = 3
                        If m_TotalSteps = m_CurrentStep Then
                            FinishButton.Enabled = True
                            NextButton.Enabled = False
                        Else
                            FinishButton.Enabled = False
                            NextButton.Enabled = True
                        End If
                    ElseIf NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then 'ACTIVE DIRECTORY
                        AdOption.Checked = True
                        m_bDomainCredentials = True
                        m_TotalSteps = 3
                        If m_TotalSteps = m_CurrentStep Then
                            FinishButton.Enabled = True
                            NextButton.Enabled = False
                        Else
                            FinishButton.Enabled = False
                            NextButton.Enabled = True
                        End If
                    End If
                Else
                    m_CurrentStep -= 1
                    Exit Sub
                End If
            ElseIf m_bDomainCredentials = True AndAlso m_CurrentStep = 3 Then
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    ConnectionManagerPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()
                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                HeaderLabel.Text = "Step " + (m_CurrentStep - 1).ToString() + " of " + (m_TotalSteps - 1).ToString() + Space(1) + ":" + Space(1) + "Domain Credentials"
                HeaderDescriptionLabel.Text = "Manage alternate credentials for Domain / Directory Servers. The application by default uses the currently logged on user context to enumerate computers and shares and to collect NTFS permissions data. If you want to specify alternate Domain Administrator credentials you may do so by clicking on the 'Add ' button below. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credentials for the selected domain."
            ElseIf m_CurrentStep = 2 Then
                ' Step 2 swaps the split panes from the step 1 layout and prefills the database
                ' options from ADConnectionManager; moving to this step validates nothing.
                SqlPanel.BringToFront()
                SubPanel.Panel1Collapsed = True
                RootPanel.Panel1Collapsed = False
                HeaderLabel.Text = "Step " + (m_CurrentStep - 1).ToString() + " of " + (m_TotalSteps - 1).ToString() + Space(1) + ":" + Space(1) + "Database Settings"
                HeaderDescriptionLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    SqlDatabaseOption.Checked = True
                    If NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication Then
                        WindowsAuthOption.Checked = True
                    ElseIf NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication Then
                        SqlAuthOption.Checked = True
                        LoadUserCreatedProfiles(SqlUserNameBox, NTFSAuditorCommon.ADConnectionManager.SQLServerUserName)
                    End If
                Else
                    MdbDatabaseOption.Checked = True
                End If
            ElseIf m_bDomainCredentials = True AndAlso m_CurrentStep = 41 Then
                ForestPanel.BringToFront()
                If NTFSAuditorCommon.ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                    ForestPanel.BringToFront()
                Else
                    EmptyPanel.BringToFront()
                    EmptyDetailsLabel.Text = "This option is applicable for enumerating computers in a domain using Active Directory Services."
                End If
                HeaderLabel.Text = "Step " + (m_CurrentStep - 1).ToString() + " of " + (m_TotalSteps - 1).ToString() + Space(1) + ":" + Space(1) + "Domain Enumeration Manager"
                HeaderDescriptionLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
            End If
            ' At the last step Finish is the only way forward; Back is available from step 2 on.
            If m_TotalSteps = m_CurrentStep Then
                FinishButton.Enabled = True
                NextButton.Enabled = False
            Else
                FinishButton.Enabled = False
                NextButton.Enabled = True
            End If

            If m_CurrentStep > 1 Then
                BackButton.Enabled = True
            Else
                BackButton.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToggleFrames")
        End Try
    End Sub

    ''' <summary>
    ''' Moves forward only within 1 to m_TotalSteps; ToggleFrames then shows the new step, and at
    ''' step 3 it validates and may move the wizard back again.
    ''' </summary>
    Private Sub cmdNext_Click(sender As System.Object, e As System.EventArgs) Handles NextButton.Click
        Try
            If (m_CurrentStep >= 1 AndAlso m_CurrentStep <= m_TotalSteps) Then
                m_CurrentStep = m_CurrentStep + 1
            End If

            ToggleFrames()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdNext_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing at step 1; going back never validates, because ToggleFrames validates only at
    ''' step 3.
    ''' </summary>
    Private Sub cmdBack_Click(sender As System.Object, e As System.EventArgs) Handles BackButton.Click
        If (m_CurrentStep > 1) Then
            m_CurrentStep = m_CurrentStep - 1
            ToggleFrames()
        End If
    End Sub


    ''' <summary>
    ''' Final commit run by Finish. For a SQL back end it records the authentication mode from the
    ''' form, saves the settings file, stores the login as a profile under SQL authentication,
    ''' copies the values into ADConnectionManager and starts the "SQLDB" process. For any back end
    ''' it then saves the enumeration setting and runs the evaluation checks. The result is False
    ''' only when an evaluation copy needs a domain choice and the user cancels that dialog, or when
    ''' an error stops the method before the result is set.
    ''' </summary>
    Public Function CheckSQLSettings() As Boolean
        Dim bRetVal As Boolean = False
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim bIsWindowsAuth As Boolean = False
        Dim strSQLUserPassword As String = String.Empty
        Dim strFilePath As String = String.Empty
        Try

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSQLServerName = SqlServerNameBox.Text.Trim()
                strSQLUserName = SqlUserNameBox.Text.Trim()
                strSQLUserPassword = SqlPasswordBox.Text.Trim()

                If WindowsAuthOption.Checked = True Then
                    bIsWindowsAuth = True
                    NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
                Else
                    NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                End If
                ' Writes to the same settings file as ValidateSQLSettings, using the values now on
                ' the form.
                strFilePath = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
                DatabaseHelper.CheckandCreateDatabaseSettings(strFilePath, "SQL", bIsWindowsAuth, strSQLServerName, strSQLUserName, NTFSAuditorCommon.ADConnectionManager.EnumerationMode)
                If Not bIsWindowsAuth Then
                    ProfileManagment.AddProfile(strSQLUserName, strSQLUserPassword)
                End If
                NTFSAuditorCommon.ADConnectionManager.SQLServerName = strSQLServerName
                NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = strSQLUserName
                NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strSQLUserName)
                NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                ' Starting "SQLDB" makes statusupdater_ProcessStart call InitializeSQLDB, so the
                ' table checks run here even if CreatePreliminarySQLDatabases already ran them at
                ' step 3.
                statusupdater.StartProcess(Me, "SQLDB", Nothing)
            End If

            DatabaseHelper.SetEnumerationSetting()
            StartupHelpers.CheckEval(False)
            If mGlob.gVssEvalType = mGlob.VSSEvalType.EVAL_VERSION Then
                ReportConstants.giAppEvaluationDomainCount = 0
                DatabaseHelper.GetAppEvalDomainList(ReportConstants.gvarAppEvaluationDomainList)
                If Not IsNothing(ReportConstants.gvarAppEvaluationDomainList) Then
                    ' The count is the number of list entries, the upper bound plus one: a list
                    ' with upper bound 2 gives 3.
                    Call DatabaseHelper.SetAppEvalDomainCount(CShort(UBound(ReportConstants.gvarAppEvaluationDomainList) + 1))
                End If
            End If
            bRetVal = True
            If mGlob.gVssEvalType = mGlob.VSSEvalType.EVAL_VERSION Then
                If (ReportConstants.giAppEvaluationDomainCount < 1) Then
                    ' The domain choice is read from the DomainSelection object handed to the
                    ' dialog, not from the dialog's own result.
                    Dim objDomainSelection As DomainSelection = New DomainSelection()
                    My.Forms.frmAppEvalDomainSelection.DomainSelectionObject = objDomainSelection
                    My.Forms.frmAppEvalDomainSelection.ShowDialog()
                    If Not objDomainSelection.IsDialogCanceled Then
                        bRetVal = True
                    Else
                        bRetVal = False
                    End If
                Else
                    bRetVal = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLSettings")
        End Try
        CheckSQLSettings = bRetVal
    End Function

    ''' <summary>
    ''' Saves the SQL settings and starts the "SQLDB" process as soon as step 3 validates, so the
    ''' starting tables are checked before Finish. It differs from the SQL part of CheckSQLSettings
    ''' by storing the login as a profile under either authentication mode. mbDBCreated is set last,
    ''' so an error anywhere before it lets the next ToggleFrames at step 3 try again.
    ''' </summary>
    Function CreatePreliminarySQLDatabases() As Boolean
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim bIsWindowsAuth As Boolean = False
        Dim strSQLUserPassword As String = String.Empty
        Dim strFilePath As String = String.Empty
        Try

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSQLServerName = SqlServerNameBox.Text.Trim()
                strSQLUserName = SqlUserNameBox.Text.Trim()
                strSQLUserPassword = SqlPasswordBox.Text.Trim()

                If WindowsAuthOption.Checked = True Then
                    bIsWindowsAuth = True
                    NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
                Else
                    NTFSAuditorCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                End If
                strFilePath = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
                DatabaseHelper.CheckandCreateDatabaseSettings(strFilePath, "SQL", bIsWindowsAuth, strSQLServerName, strSQLUserName, NTFSAuditorCommon.ADConnectionManager.EnumerationMode)
                ProfileManagment.AddProfile(strSQLUserName, strSQLUserPassword)
                NTFSAuditorCommon.ADConnectionManager.SQLServerName = strSQLServerName
                NTFSAuditorCommon.ADConnectionManager.SQLServerUserName = strSQLUserName
                NTFSAuditorCommon.ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strSQLUserName)
                NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                statusupdater.StartProcess(Me, "SQLDB", Nothing)
                mbDBCreated = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreatePreliminarySQLDatabases")
        End Try
    End Function


    ''' <summary>
    ''' Commits the settings through CheckSQLSettings and then closes with DialogResult.OK; closing
    ''' raises FormClosed, which clears the wizard menu check.
    ''' </summary>
    Private Sub Finish_Click(sender As Object, e As System.EventArgs) Handles FinishButton.Click
        CheckSQLSettings()
        DialogResult = DialogResult.OK
        Close()
    End Sub

#End Region

    ''' <summary>
    ''' With this constructor ShowWizard stays False, so Load unchecks the startup check box.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' ShowAppWizard becomes the initial state of the startup check box once Load runs.
    ''' </summary>
    Public Sub New(ByVal ShowAppWizard As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ShowWizard = ShowAppWizard

    End Sub
    ''' <summary>
    ''' Stores every change of the startup check box, including the one Load makes when it copies
    ''' ShowWizard.
    ''' </summary>
    Private Sub chkStartup_CheckStateChanged(sender As System.Object, e As System.EventArgs) Handles StartupCheckBox.CheckStateChanged
        Try
            DatabaseHelper.SetStartupWizardVisibleSetting(StartupCheckBox.Checked)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub


    ''' <summary>
    ''' Same as connections_Changed, but keeps ForestGrid's buttons in step with its rows.
    ''' </summary>
    Private Sub dgForest_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles ForestGrid.CellPainting
        InvalidateEditItems()
    End Sub


    ''' <summary>
    ''' Enumerates the forest's domains through ADConnectionManager, then reloads ConnectionsGrid
    ''' rather than ForestGrid.
    ''' </summary>
    Private Sub tsbAddForest_Click(sender As Object, e As System.EventArgs) Handles AddForestDomainsButton.Click
        Try
            NTFSAuditorCommon.ADConnectionManager.EnumerateDomainsInForest()
            NTFSAuditorCommon.ADConnectionManager.LoadExistingConnection(Me.ConnectionsGrid)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tsbAddForest_Click")
        End Try
    End Sub
End Class
End Namespace
