' Lists the share scan profiles saved in the database and lets the user create, edit, preview or
' delete them. One ShareProfileInfo object is held by the form, comes in through the constructor
' or the ShareProfObject property, and is handed to every frmShareProfile dialog this form opens.
' Before New and Edit it is reset to Create mode with an empty name; Edit then loads the stored
' shares and details into it and switches it to Edit mode. ReLoadProfiles is the refresh path: it
' reads names from the database, refills the list through LoadExistingProfiles, then sets button
' states through EnableButtons. When no profiles exist, a placeholder message becomes the only
' selected item, and EnableButtons compares against that exact text to disable Delete, Preview and
' Edit.
Namespace NTFSAuditorDomainScanner
Public Class frmShareProfileManager
    Inherits System.Windows.Forms.Form

#Region "Private Members"
    ''' <summary>
    ''' Passed as the module argument of every log call made by this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmShareProfileManager"
    ''' <summary>
    ''' Backing field for ShareProfObject; its DatabasePath and ErrorLogFile are read for every
    ''' database call and log write here.
    ''' </summary>
    Private pShareProfileInfo As ShareProfileInfo
    ''' <summary>
    ''' Title used on every message box this form shows.
    ''' </summary>
    Public Const CAPTION As String = "Scan Profile (Shares)"
#End Region

#Region "Interface"

#Region "Properties"
    ''' <summary>
    ''' Stays Nothing after the parameterless constructor, so it must be assigned before the form
    ''' loads, because ReLoadProfiles reads DatabasePath from it.
    ''' </summary>
    Public Property ShareProfObject() As ShareProfileInfo
        Get
            Return pShareProfileInfo
        End Get
        Set(ByVal Value As ShareProfileInfo)
            pShareProfileInfo = Value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Delete, Preview and Edit are enabled only when the selected item is a real profile name.
    ''' With "Weekly" selected Flag becomes True; with only the placeholder selected it stays False.
    ''' If items exist but none is selected, SelectedItem.ToString throws, the catch logs it and the
    ''' buttons keep their previous state.
    ''' </summary>
    Public Sub EnableButtons()
        Dim Flag As Boolean = False
        Try
            ' The placeholder text must match character for character the string compared on the
            ' next check and the ones added in LoadExistingProfiles and the Load handler.
            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If
            If lstProfiles.Items.Count > 0 Then
                If lstProfiles.SelectedItem.ToString = "No profiles available. Please Click New to create a profile..." Then
                    Flag = False
                Else
                    Flag = True
                End If
            End If
            cmdDelete.Enabled = Flag
            cmdPreview.Enabled = Flag
            cmdEdit.Enabled = Flag
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnableButtons")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the list, adds the names in the order given, then selects index 0 in both the empty
    ''' and non-empty cases, so EnableButtons always finds a selection afterwards.
    ''' </summary>
    Public Sub LoadExistingProfiles(ByVal VarProfile As List(Of String))
        Dim strProfile As String
        Try
            lstProfiles.Items.Clear()
            For Each strProfile In VarProfile
                lstProfiles.Items.Add(strProfile)
            Next

            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If
            If lstProfiles.Items.Count > 0 Then
                lstProfiles.SelectedIndex = 0
            End If
        Catch ex As Exception
            NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoaDExistingProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the profile dialog on the shared object as it currently stands; unlike CmdNew_Click it
    ''' does not reset the mode or name first.
    ''' </summary>
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        Dim frmProfile As frmShareProfile
        Try
            frmProfile = New NTFSAuditorDomainScanner.frmShareProfile(ShareProfObject)

            If frmProfile.ShowDialog = Windows.Forms.DialogResult.OK Then
            End If
            frmProfile = Nothing
            ' The list is reloaded whether the dialog returned OK or was cancelled.
            Me.ReLoadProfiles()

        Catch ex As Exception
            Call DomainTreeForms.DomainScanFunctions.WriteToLogFile(pShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "CreateNewAccountProfile", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog closes with OK; a null or empty name, a cancel, or any
    ''' exception returns False without further action. The shared object's mode is not changed
    ''' here, so it opens in whatever mode it was last left in.
    ''' </summary>
    Public Function EditProfile(ByVal profileName As String) As Boolean
        Dim Varttest As New Dictionary(Of String, List(Of String))
        Dim frmProfile As frmShareProfile
        Dim flag As Boolean = False
        Dim yRes As DialogResult
        Try
            If Not String.IsNullOrEmpty(profileName) Then
                ' The shared object is passed along with the name so the stored settings for that
                ' profile can be read into it before the dialog is built from it.
                DomainTreeForms.DomainScanFunctions.GetSavedShareProfilesDetails(profileName, Me.ShareProfObject.DatabasePath, Me.ShareProfObject, Me.ShareProfObject.ErrorLogFile)

                frmProfile = New frmShareProfile(Me.ShareProfObject)
                frmProfile.Text = "Scan Profile (Shares)-" & Space(1) & profileName
                yRes = frmProfile.ShowDialog()
                If yRes = Windows.Forms.DialogResult.OK Then
                    flag = True
                End If
                frmProfile = Nothing
            End If
        Catch ex As Exception
            Call DomainTreeForms.DomainScanFunctions.WriteToLogFile(pShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "EditProfile", String.Empty)
        End Try
        Return flag
    End Function

    ''' <summary>
    ''' Puts the shared object back to Create mode with a blank name so the next dialog does not
    ''' carry over the previous profile's identity; its other fields are left as they are.
    ''' </summary>
    Public Sub ResetPreviousItems(ByVal objUserProfileInfoObject As ShareProfileInfo)
        Try
            objUserProfileInfoObject.OperationMode = ShareProfileInfo.Modes.Create
            objUserProfileInfoObject.ProfileName = String.Empty
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ResetPreviousItems")
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: names are fetched first, the list is refilled, then buttons follow the new
    ''' selection. Nothing is caught here, so a failure reaches the caller's Try block.
    ''' </summary>
    Public Sub ReLoadProfiles()
        ' This local list hides the form's list box of the same name, so inside this method
        ' lstProfiles means the name collection, not the control.
        Dim lstProfiles As New List(Of String)
        Call DomainTreeForms.DomainScanFunctions.GetShareSavedProfileListFromDB(ShareProfObject.DatabasePath, lstProfiles, ShareProfObject.ErrorLogFile)
        Call Me.LoadExistingProfiles(lstProfiles)
        Call Me.EnableButtons()
    End Sub

#End Region
#End Region

#Region "Ctors and Dtors"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The profile object is stored before InitializeComponent, so it is already set when the
    ''' controls are created.
    ''' </summary>
    Public Sub New(ByVal objuserprof As ShareProfileInfo)
        MyBase.New()

        ShareProfObject = objuserprof

        InitializeComponent()
    End Sub

#End Region

#Region "Events Handling"

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The reset comes first so the dialog starts as a new profile. The success message and reload
    ''' happen only on OK; after a cancel the list is left untouched.
    ''' </summary>
    Private Sub CmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdNew.Click
        Dim frmCreate As frmShareProfile
        Try
            Call Me.ResetPreviousItems(Me.ShareProfObject)

            frmCreate = New frmShareProfile(ShareProfObject)
            frmCreate.ShowDialog()

            If frmCreate.DialogResult = Windows.Forms.DialogResult.OK Then
                MessageBox.Show("Profile created successfully.", CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.ReLoadProfiles()
            End If

            frmCreate = Nothing

        Catch ex As Exception
            Call DomainTreeForms.DomainScanFunctions.WriteToLogFile(pShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Delete stays disabled while the placeholder is selected, so the confirmed name here is a
    ''' saved profile. The name is shown between single quotes (Chr(39)) in the prompt.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            If Me.lstProfiles.Items.Count > 0 AndAlso Not lstProfiles.SelectedItem Is Nothing Then
                If Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString) Then
                    If MessageBox.Show("Do you want to delete profile" & Space(1) & Chr(39) & lstProfiles.SelectedItem.ToString & Chr(39) & "?", CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Call Me.DeleteShareProfileInDB(ShareProfObject.DatabasePath, lstProfiles.SelectedItem.ToString, ShareProfObject.ErrorLogFile)
                        Me.ReLoadProfiles()
                    End If
                End If
            End If

            ' Runs even when the user answers No, so button states are refreshed on every click.
            Call Me.EnableButtons()

        Catch ex As Exception
            Call DomainTreeForms.DomainScanFunctions.WriteToLogFile(ShareProfObject.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the table by back end: the MDB option uses tblShareSavedProfileDetails, any other
    ''' option uses the SCPRSHARE-prefixed table and the Ex connection routines. Errors are handled
    ''' with On Error GoTo, jumping to Err_Handler. The result is bReturnValue, which this method
    ''' only ever sets to False, and cmdDelete_Click ignores it.
    ''' </summary>
    Private Function DeleteShareProfileInDB(ByVal strDatabaseName As String, ByVal strProfileName As String, ByVal strErrorFile As String) As Boolean
        On Error GoTo Err_Handler

        Dim cnObjADO As Object = Nothing
        Dim rsObjADO As Object = Nothing
        Dim bReturnValue As Boolean = False
        Dim bConnectionOpen As Boolean = False
        Dim bFound As Boolean = False
        Dim sTableName As String = String.Empty
        Dim sShareTableName As String = String.Empty

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            bConnectionOpen = NTFSAuditorCommon.mGlob.OpenConnection(cnObjADO, strDatabaseName)
            sTableName = "[tblShareSavedProfileDetails]"
        Else
            bConnectionOpen = NTFSAuditorCommon.mGlob.OpenDBConnectionEx(cnObjADO, strDatabaseName)
            sTableName = "[SCPRSHAREtblShareSavedProfileDetails]"
        End If

        ' If the connection does not open, nothing is deleted and nothing is logged.
        If bConnectionOpen Then
            ' Every row with this profile name is removed. The name goes through Quotes before it
            ' is placed in the SQL text.
            cnObjADO.Execute("DELETE FROM " & sTableName & " WHERE [Profile Name] = " & DomainTreeForms.DomainScanFunctions.Quotes(strProfileName), , NTFSAuditorCommon.mGlob.adExecuteNoRecords)

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(cnObjADO)
            Else
                Call NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cnObjADO)
            End If
        End If

' Both the normal path and Err_Handler finish here through Resume, so cleanup runs on success and
' failure alike; rsObjADO is never assigned in this method, so its branch is skipped.
Exit_Handler:
        DeleteShareProfileInDB = bReturnValue

        If Not rsObjADO Is Nothing Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseRecordset(rsObjADO, True)
            Else
                Call NTFSAuditorCommon.mGlob.CloseRecordsetEx(rsObjADO)
            End If
        End If

        If Not cnObjADO Is Nothing Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                Call NTFSAuditorCommon.mGlob.CloseConnection(cnObjADO)
            Else
                Call NTFSAuditorCommon.mGlob.CloseDBConnectionEx(cnObjADO)
            End If
        End If
        Exit Function

Err_Handler:
        ' The error is logged only when an error file path was supplied.
        If Not DomainTreeForms.DomainScanFunctions.ISEmpty(strErrorFile) Then Call DomainTreeForms.DomainScanFunctions.WriteToLogFile(strErrorFile, Err.Number, Err.Description, MODULE_NAME, "DeleteShareProfileInDB", Nothing)
        bReturnValue = False
        Resume Exit_Handler
    End Function

    ''' <summary>
    ''' Reads the share list saved under the selected name and shows it modally in a ReportHostsForm
    ''' titled "Preview - " followed by the name.
    ''' </summary>
    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        Dim lstProfileShares As New List(Of String)
        Dim SharePreview As DomainTreeForms.ReportHostsForm
        Try
            If Me.lstProfiles.Items.Count > 0 AndAlso Not lstProfiles.SelectedItem Is Nothing Then
                If Not String.IsNullOrEmpty(Me.lstProfiles.SelectedItem.ToString) Then
                    lstProfileShares = DomainTreeForms.DomainScanFunctions.GetProfileSavedShares(Me.lstProfiles.SelectedItem.ToString, pShareProfileInfo.DatabasePath)
                    SharePreview = New DomainTreeForms.ReportHostsForm()
                    SharePreview.Text = "Preview -" & Space(1) & Me.lstProfiles.SelectedItem.ToString
                    Call SharePreview.LoadSelectedShares(lstProfileShares, Me.lstProfiles.SelectedItem.ToString)
                    Call SharePreview.ShowDialog()
                    SharePreview = Nothing
                End If
            End If

        Catch ex As Exception
            Call DomainTreeForms.DomainScanFunctions.WriteToLogFile(pShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        Finally
            ' Clears the reference on every path, including after an exception.
            SharePreview = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: reset the shared object, load the saved shares into
    ''' ShareDomWrapper, switch to Edit mode with the selected name, read the saved details, then
    ''' open the dialog. The dialog therefore sees Edit mode and the stored profile. A message
    ''' confirms an OK close; the list is not reloaded afterwards.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim lstShareResultItems As New List(Of NTFSAuditorCommon.ShareDomainWrapper)
        Dim frmShareProfile As frmShareProfile
        Dim yRes As DialogResult
        Try
            If Me.lstProfiles.Items.Count > 0 AndAlso Not lstProfiles.SelectedItem Is Nothing Then
                If Not String.IsNullOrEmpty(Me.lstProfiles.SelectedItem.ToString) Then
                    Call Me.ResetPreviousItems(Me.ShareProfObject)
                    lstShareResultItems = DomainTreeForms.DomainScanFunctions.GetShareProfileSavedShares(Me.lstProfiles.SelectedItem.ToString(), Me.ShareProfObject.DatabasePath)
                    Me.ShareProfObject.ShareDomWrapper = lstShareResultItems
                    Me.ShareProfObject.OperationMode = ShareProfileInfo.Modes.Edit
                    Me.ShareProfObject.ProfileName = Me.lstProfiles.SelectedItem.ToString
                    DomainTreeForms.DomainScanFunctions.GetSavedShareProfilesDetails(lstProfiles.SelectedItem.ToString, Me.ShareProfObject.DatabasePath, Me.ShareProfObject, Me.ShareProfObject.ErrorLogFile)

                    frmShareProfile = New frmShareProfile(ShareProfObject)
                    frmShareProfile.Text = "Scan Profile (Shares)-" & Space(1) & Me.lstProfiles.SelectedItem.ToString()
                    yRes = frmShareProfile.ShowDialog()
                    If yRes = Windows.Forms.DialogResult.OK Then
                        MessageBox.Show("'" & Me.lstProfiles.SelectedItem.ToString & "'" & Space(1) & "has been updated.", CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)

                    End If
                    frmShareProfile = Nothing
                End If
            End If

        Catch ex As Exception
            Call DomainTreeForms.DomainScanFunctions.WriteToLogFile(pShareProfileInfo.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' ReLoadProfiles already selects the first item and adds the placeholder when the list is
    ''' empty, so the checks after it leave the same state. If ReLoadProfiles throws, for example
    ''' because ShareProfObject was never set, the remaining steps are skipped and the error is
    ''' logged.
    ''' </summary>
    Private Sub frmShareProfileManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call Me.ReLoadProfiles()
            If Me.lstProfiles.Items.Count > 0 Then
                Me.lstProfiles.SelectedIndex = 0
            End If
            If Me.lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                Me.lstProfiles.SelectedIndex = 0
            End If
            Call Me.EnableButtons()
        Catch ex As Exception
            Call NTFSAuditorCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmShareProfileManager_Load")
        End Try
    End Sub

#End Region

End Class
End Namespace
