' Lets the user manage saved user and group scan profiles: list them, create, edit, preview and
' delete them. One UserProfileInfo object, given through the constructor or the property, is
' shared with every frmAccountProfile dialog opened here. Before each create or edit, the object
' is reset with ResetPreviousItems and then, for edits, filled from the database. After a create
' or delete, ReLoadProfiles reads the names from the database, LoadExistingProfiles fills the list
' box, and EnableButtons sets the Delete, Preview and Edit buttons. When there are no profiles, a
' placeholder line fills the list. Errors are written to the log file named by the shared object.
Imports NTFSAuditorCommon
Imports NTFSSecurityAuditorManager
Imports DomainTreeForms
Imports VB = Microsoft.VisualBasic

Namespace NTFSAuditorDomainScanner
Public Class frmUserProfiles
    Public Const MODULE_NAME As String = "frmUserProfiles" & Chr(34)
    ''' <summary>
    ''' The shared profile state. Its DatabasePath and ErrorLogFileName are read by nearly every
    ''' method, including the exception handlers, so it must be assigned before the form is used.
    ''' </summary>
    Private mobjUserProfileInfo As UserProfileInfo
    Public Const CAPTION As String = "Scan Profile (Users/Groups)"

    ''' <summary>
    ''' Exposes the shared profile object so a caller that used the parameterless constructor can
    ''' assign it after construction.
    ''' </summary>
    Public Property UserProfileInfoObject() As UserProfileInfo
        Get
            Return mobjUserProfileInfo
        End Get
        Set(ByVal value As UserProfileInfo)
            mobjUserProfileInfo = value
        End Set
    End Property


    ''' <summary>
    ''' Form load
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmUserProfiles_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The list may already have been filled by LoadExistingProfiles before the form is shown.
        ' Either the first real profile or the placeholder ends up selected, which EnableButtons
        ' then relies on.
        If lstProfiles.Items.Count > 0 Then
            lstProfiles.SelectedIndex = 0
        End If
        If lstProfiles.Items.Count = 0 Then
            lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
            lstProfiles.SelectedIndex = 0
        End If

        EnableButtons()
    End Sub


    ''' <summary>
    ''' Initialize controls on the Form
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EnableButtons()
        ' Buttons are enabled only when the selected item is not the placeholder text. The
        ' comparison is an exact string match, so this literal must stay identical to the
        ' placeholder added in the Load handler and in LoadExistingProfiles.
        Dim blnFlag As Boolean = False
        Try
            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If
            If lstProfiles.Items.Count > 0 Then
                ' If items exist but nothing is selected, SelectedItem is Nothing and ToString
                ' throws. The handler below logs the error, and the three buttons keep whatever
                ' state they had before.
                If lstProfiles.SelectedItem.ToString = "No profiles available. Please Click New to create a profile..." Then
                    blnFlag = False
                Else
                    blnFlag = True
                End If

            End If
            cmdDelete.Enabled = blnFlag
            cmdPreview.Enabled = blnFlag
            cmdEdit.Enabled = blnFlag


        Catch ex As Exception
            WriteToLogFile(UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "EnableButtons", String.Empty)
        End Try


    End Sub

    ''' <summary>
    ''' Load available profiles in database
    ''' </summary>
    Public Sub LoadExistingProfiles(ByVal VarProfile As List(Of String))
        Dim VarProfileCount As String
        Try
            ' Replaces the whole list with the given names in their given order. For example,
            ' {"A", "B"} leaves "A" selected, and an empty list leaves only the placeholder,
            ' selected.
            lstProfiles.Items.Clear()

            For Each VarProfileCount In VarProfile
                lstProfiles.Items.Add(VarProfileCount)
            Next

            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0

            End If

            If lstProfiles.Items.Count > 0 Then
                ' Runs after the placeholder branch too, so index 0 is selected in both cases.
                lstProfiles.SelectedIndex = 0
            End If

        Catch ex As Exception
            WriteToLogFile(UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoaDExistingProfiles", String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' Create new profile - display profile form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdNew.Click
        Try
            ' The reset makes the dialog open in Create mode with a blank name, no servers or
            ' accounts, and all three account kinds switched on. The list is reloaded whatever the
            ' dialog result, so Cancel simply redraws the same names.
            ResetPreviousItems(UserProfileInfoObject)
            Dim frmAccountProfileObj As New frmAccountProfile(UserProfileInfoObject)
            frmAccountProfileObj.ShowDialog()
            If frmAccountProfileObj.DialogResult = Windows.Forms.DialogResult.OK Then
                MessageBox.Show("Profile created successfully.", CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            frmAccountProfileObj = Nothing
            ReLoadProfiles()
        Catch ex As Exception
            WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Create new account profile
    ''' </summary>
    ''' <param name="strNewProfileName"></param>
    ''' <remarks></remarks>
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        ' Same flow as the New button, but for callers that need the created name. The ByRef
        ' argument is written only when the dialog returns OK; on Cancel or on an error, the
        ' caller's value is left unchanged.
        Try
            ResetPreviousItems(UserProfileInfoObject)
            Dim frmAccountProfileObj As New frmAccountProfile(UserProfileInfoObject)
            If frmAccountProfileObj.ShowDialog() = Windows.Forms.DialogResult.OK Then

                ' Reads the name from the shared object after the dialog closes, since the dialog
                ' was handed that same object.
                strNewProfileName = UserProfileInfoObject.ProfileName
            End If
            frmAccountProfileObj = Nothing
            ReLoadProfiles()
        Catch ex As Exception
            WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateNewAccountProfile", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Edit profile and save updated information to DB
    ''' </summary>
    ''' <param name="profileName"></param>
    ''' <remarks></remarks>
    Public Function EditProfile(ByVal profileName As String) As Boolean
        Dim objAccountNames As New Dictionary(Of String, List(Of String))
        Dim frmAccountProfileObj As frmAccountProfile
        Dim blnFlag As Boolean = False
        Dim dlgRes As DialogResult
        Try
            ' A null or empty name skips everything, and the function returns False without
            ' opening a dialog.
            If Not String.IsNullOrEmpty(profileName) Then
                ' Order matters here: the reset sets the mode back to Create and clears the name
                ' and accounts. The Edit mode, the name and the saved accounts must therefore be
                ' set after it, followed by the remaining saved details.
                ResetPreviousItems(UserProfileInfoObject)
                GetUserProfileSavedAccounts(profileName, UserProfileInfoObject.DatabasePath, objAccountNames, UserProfileInfoObject.ErrorLogFileName)
                ' Replaces the dictionary that the reset just cleared with the one loaded for this
                ' profile.
                UserProfileInfoObject.SelectedUserAccounts = objAccountNames
                UserProfileInfoObject.OperationMode = UserProfileInfo.Modes.Edit
                UserProfileInfoObject.ProfileName = profileName
                GetSavedUserProfilesDetails(profileName, UserProfileInfoObject.DatabasePath, UserProfileInfoObject, UserProfileInfoObject.ErrorLogFileName)

                frmAccountProfileObj = New frmAccountProfile(UserProfileInfoObject)
                ' Builds a title such as "Scan Profile (Users/Groups)- Finance"; Space(1) adds the
                ' single space after the hyphen.
                frmAccountProfileObj.Text = CAPTION & "-" & Space(1) & profileName
                dlgRes = frmAccountProfileObj.ShowDialog()
                ' Returns True only for OK. Unlike the create paths, this method does not reload
                ' the list box.
                If dlgRes = Windows.Forms.DialogResult.OK Then
                    blnFlag = True

                End If
                frmAccountProfileObj = Nothing
            End If

        Catch ex As Exception
            WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "EditProfile", String.Empty)
        End Try
        Return blnFlag
    End Function

    ''' <summary>
    ''' Reset all items from User Profile Object
    ''' </summary>
    ''' <param name="objUserProfileInfoObject"></param>
    ''' <remarks></remarks>
    Public Sub ResetPreviousItems(ByVal objUserProfileInfoObject As UserProfileInfo)
        Try
            ' Restores defaults in place on the object passed in. Any exception is swallowed.
            ' Because the two Clear calls come last, the flags, mode and names are already reset
            ' even if one of those collections throws.
            objUserProfileInfoObject.IsGlobalGroup = True
            objUserProfileInfoObject.IsLocalGroup = True
            objUserProfileInfoObject.IsUserAccount = True
            objUserProfileInfoObject.OperationMode = UserProfileInfo.Modes.Create
            objUserProfileInfoObject.ProfileName = String.Empty
            objUserProfileInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.Server
            objUserProfileInfoObject.SelectedScanProfileName = String.Empty
            objUserProfileInfoObject.SelectedServers.Clear()
            objUserProfileInfoObject.SelectedUserAccounts.Clear()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reload profile for current Domain when user edits , deletes
    ''' or creates new profile
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReLoadProfiles()
        ' This method has no handler of its own, so an exception raised here passes to the
        ' caller's Try block. The buttons are re-evaluated after the list is refilled, because the
        ' selection may have moved to the placeholder.
        Dim userProfilesList As New List(Of String)
        GetUserSavedProfileListFromDB(UserProfileInfoObject.DatabasePath, userProfilesList, UserProfileInfoObject.ErrorLogFileName)
        LoadExistingProfiles(userProfilesList)
        EnableButtons()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal objuserprof As UserProfileInfo)

        ' The shared object is stored before InitializeComponent, so it is already available when
        ' the designer code wires up the controls.
        mobjUserProfileInfo = objuserprof

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Delete existing profile
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            'Delete item
            If lstProfiles.Items.Count > 0 Then
                ' The placeholder can only be selected while Delete is disabled, so in practice
                ' this path receives real profile names. Nothing is deleted unless the user
                ' answers Yes.
                If lstProfiles.SelectedItem IsNot Nothing Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString) Then
                        If MessageBox.Show("Do you want to delete profile" & Space(1) & "'" & lstProfiles.SelectedItem.ToString & "'" & "?", CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                            DeleteProfileFromDB(UserProfileInfoObject.DatabasePath, lstProfiles.SelectedItem.ToString, UserProfileInfoObject.ErrorLogFileName)
                            ReLoadProfiles()
                        End If
                    End If
                End If
            End If
            ' Runs even when the user declines, so the buttons match the current selection.
            EnableButtons()
        Catch ex As Exception
            WriteToLogFile(UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Delete profile from DB
    ''' </summary>
    ''' <param name="sourcePath"></param>
    ''' <param name="profileName"></param>
    ''' <param name="logFilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DeleteProfileFromDB(ByVal sourcePath As String, ByVal profileName As String, ByVal logFilePath As String) As Boolean
        ' Any runtime error jumps to PROC_ERR, which logs it and resumes at PROC_EXIT, so the
        ' cleanup code runs on both success and failure.
        On Error GoTo PROC_ERR
        Dim objDAO As Object = Nothing
        Dim RS As Object = Nothing
        Dim blnDeleteProfiles As Boolean = False
        Dim blnIsOpenConnection As Boolean = False
        Dim strDeleteProfileDetailsQuery As String = String.Empty
        Dim strDeleteProfilesQuery As String = String.Empty


        'Check  connection
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            blnIsOpenConnection = OpenConnection(objDAO, sourcePath)
            strDeleteProfileDetailsQuery = "[tblUserSavedProfileDetails]"
            strDeleteProfilesQuery = "[tblUserSavedProfiles]"

        Else
            blnIsOpenConnection = OpenDBConnectionEx(objDAO, sourcePath)
            strDeleteProfileDetailsQuery = "[SCPRUSERtblUserSavedProfileDetails]"
            strDeleteProfilesQuery = "[SCPRUSERtblUserSavedProfiles]"

        End If


        ' If the connection cannot be opened, nothing is deleted and no error is raised.
        If blnIsOpenConnection Then
            'Delete Profile settings from TblUserSavedProfiles
            objDAO.Execute("DELETE FROM " & strDeleteProfileDetailsQuery & " WHERE [Profile Name] = " & DomainScanFunctions.Quotes(profileName), , mGlob.adExecuteNoRecords)

            objDAO.Execute("DELETE FROM " & strDeleteProfilesQuery & " WHERE [Profile Name] = " & DomainScanFunctions.Quotes(profileName), , mGlob.adExecuteNoRecords)

            'Close connection
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objDAO)
            Else
                CloseDBConnectionEx(objDAO)

            End If
        End If

PROC_EXIT:
        DeleteProfileFromDB = blnDeleteProfiles
        'Close recordset
        If Not RS Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(RS, True)
            Else
                CloseRecordsetEx(RS)
            End If
        End If

        'Close connection
        If Not objDAO Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objDAO)
            Else
                CloseDBConnectionEx(objDAO)
            End If
        End If
        Exit Function

PROC_ERR:
        ' Logs only when a log path is set, then clears the flag before resuming at PROC_EXIT.
        If Not DomainScanFunctions.ISEmpty(logFilePath) Then
            WriteToLogFile(logFilePath, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End If

        blnDeleteProfiles = False
        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Preview profile
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        Dim objAccountNames As New Dictionary(Of String, List(Of String))
        Dim frmPreviewAccountsObj As ReportHostsForm
        Try

            If lstProfiles.Items.Count > 0 Then
                If lstProfiles.SelectedItem IsNot Nothing Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString) Then
                        ' Preview reads the selected profile's accounts into a local dictionary
                        ' and leaves the shared profile object untouched, unlike Edit.
                        GetUserProfileSavedAccounts(lstProfiles.SelectedItem.ToString, UserProfileInfoObject.DatabasePath, objAccountNames, UserProfileInfoObject.ErrorLogFileName)

                        frmPreviewAccountsObj = New ReportHostsForm
                        frmPreviewAccountsObj.Text = "Preview" & " -" & Space(1) & lstProfiles.SelectedItem.ToString
                        ' The report form gets both the accounts dictionary, keyed by string with
                        ' a list of strings per key, and the profile name.
                        frmPreviewAccountsObj.LoadSelectedUserAccounts(objAccountNames, lstProfiles.SelectedItem.ToString)
                        frmPreviewAccountsObj.ShowDialog()
                        frmPreviewAccountsObj = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        Finally
            frmPreviewAccountsObj = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Edit existing profile
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim objAccountNames As New Dictionary(Of String, List(Of String))
        Dim frmAccountProfileObj As frmAccountProfile
        Dim dlgRes As DialogResult
        Try

            If lstProfiles.Items.Count > 0 Then
                If lstProfiles.SelectedItem IsNot Nothing Then
                    If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString) Then
                        ' Follows the same sequence as EditProfile, taking the name from the list
                        ' selection: reset first, then load the accounts, set Edit mode and the
                        ' name, then load the remaining details. The list is not reloaded
                        ' afterwards, so the edited profile stays selected.
                        ResetPreviousItems(UserProfileInfoObject)

                        GetUserProfileSavedAccounts(lstProfiles.SelectedItem.ToString, UserProfileInfoObject.DatabasePath, objAccountNames, UserProfileInfoObject.ErrorLogFileName)
                        UserProfileInfoObject.SelectedUserAccounts = objAccountNames
                        UserProfileInfoObject.OperationMode = UserProfileInfo.Modes.Edit
                        UserProfileInfoObject.ProfileName = lstProfiles.SelectedItem.ToString
                        GetSavedUserProfilesDetails(lstProfiles.SelectedItem.ToString, UserProfileInfoObject.DatabasePath, UserProfileInfoObject, UserProfileInfoObject.ErrorLogFileName)

                        frmAccountProfileObj = New frmAccountProfile(UserProfileInfoObject)
                        frmAccountProfileObj.Text = CAPTION & "-" & Space(1) & lstProfiles.SelectedItem.ToString
                        dlgRes = frmAccountProfileObj.ShowDialog()
                        If dlgRes = Windows.Forms.DialogResult.OK Then
                            ' The confirmation names the profile taken from the list, because the
                            ' selection does not change while the modal dialog is open.
                            MessageBox.Show("'" & lstProfiles.SelectedItem.ToString & "'" & Space(1) & "has been updated.", CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        frmAccountProfileObj = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub
End Class
End Namespace
