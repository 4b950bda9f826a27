' Runs a wizard dialog that gathers servers and user or group accounts into a UserProfileInfo and,
' on Finish, stores that profile in either an MDB or another back-end database. An
' ExportWizardNavigator built over pnlHolder drives the pages: the Next, Back and Finish buttons
' forward to it, and its ViewActivated event sets the heading, description and button states. When
' Finish is accepted, the profile's existing rows are deleted first. Then one profile row is
' inserted per server that has a domain, one more with blank host and domain, and one detail row
' per account. Each database helper picks its table names and open/close routines from
' ADConnectionManager.BackEndDatabase and opens and closes its own connection on every call.
#Region " NameSpace Import  "
Imports DomainTreeForms
Imports System.ComponentModel
Imports Pelvera.Office.Application
Imports Pelvera.Office.Application.UI
Imports NTFSAuditorCommon
#End Region

Namespace NTFSAuditorDomainScanner
''' <summary>
''' The navigator's pages and the save methods work on the same UserProfileInfo, so whatever the
''' pages fill in is what cmdFinish_Click writes.
''' </summary>
Public Class frmAccountProfile

#Region " Delcarations "

    Public Const STEP1 As String = "Select servers to view users and groups."
    Public Const STEP2 As String = "Select User/Group Account(s)"
    Public Const DESCRIPTION2 As String = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
    ''' <summary>
    ''' Passed to WriteToLogFile as the module name when a save method logs an error.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmAccountProfile"
    ''' <summary>
    ''' Each constructed instance adds a WeakReference to this shared list under a lock, so the list
    ''' never keeps a closed form alive.
    ''' </summary>
    Private Shared weakRefs As ArrayList = New ArrayList

    Private WithEvents _navigator As NavigatorBase

    Dim sHostName As String
    Dim sDomainName As String
    Dim objUserProfile As UserProfile
    ''' <summary>
    ''' Backing field of UserProfInfoObject; the save methods read it directly through Me. because
    ''' their own parameter of the same name hides it.
    ''' </summary>
    Dim objUserProfileInfo As UserProfileInfo

#End Region

#Region " Methods Implementation "

    Private Sub frmAccountProfile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Navigation starts only at load time, after either constructor has built the navigator
        ' over pnlHolder.
        _navigator.StartNavigation()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' Next and Back ignore Navigate's Boolean result; only Finish acts on it.
        _navigator.Navigate("next")
    End Sub

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        _navigator.Navigate("back")
    End Sub

    Private Sub cmdFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFinish.Click

        ' Saving happens only when the navigator accepts "finish"; if it returns False, nothing is
        ' written and the dialog stays open.
        If _navigator.Navigate("finish") Then
            Dim bSaved As Boolean = True

            'Save profile name and location in database
            SaveProfileNameAndLocation(UserProfInfoObject.ProfileName, UserProfInfoObject.DatabasePath, UserProfInfoObject.ErrorLogFileName)

            ''===================== Insert server list =====================
            For Each sServer As String In UserProfInfoObject.SelectedServers.Keys
                ' This local hides the form field of the same name.
                Dim sDomainName As String = String.Empty
                ' The key comes from the same collection's Keys, so the lookup finds it; a server
                ' mapped to an empty or null domain gets no row.
                UserProfInfoObject.SelectedServers.TryGetValue(sServer, sDomainName)
                If (Not String.IsNullOrEmpty(sDomainName)) Then
                    ' One failed row clears bSaved, but the loop goes on and still writes the
                    ' remaining servers and accounts.
                    If Not SaveProfileInDB(UserProfInfoObject, sDomainName, sServer) Then bSaved = False
                End If
            Next

            ''===================== Insert account names =====================
            If Not SaveProfileInDB(UserProfInfoObject, "", "") Then bSaved = False

            ' Each value is a list whose item 0 is the account type and item 1 the host name, as
            ' SaveUserProfileDetails reads it.
            For Each sAccName As String In UserProfInfoObject.SelectedUserAccounts.Keys
                Dim arrAccountTypeAndName As New List(Of String)
                UserProfInfoObject.SelectedUserAccounts.TryGetValue(sAccName, arrAccountTypeAndName)
                If (Not String.IsNullOrEmpty(sAccName)) Then
                    Dim sDomain As String = String.Empty
                    If (arrAccountTypeAndName.Count > 0) Then
                        sDomain = arrAccountTypeAndName.Item(0).ToString
                    End If
                    ' The profile name is passed both by itself and inside UserProfInfoObject;
                    ' both hold the same value here.
                    If Not SaveUserProfileDetails(UserProfInfoObject.ProfileName, UserProfInfoObject, sAccName, arrAccountTypeAndName) Then bSaved = False
                End If
            Next

            ' A row that was not written keeps the dialog open, so the profile is not reported saved.
            If bSaved Then Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Unlike the other constructor, this one creates a fresh, empty UserProfileInfo after
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        SyncLock weakRefs
            weakRefs.Add(New WeakReference(Me))
        End SyncLock

        InitializeComponent()
        ' Must be assigned before the navigator is built, because the navigator is given this
        ' object.
        UserProfInfoObject = New UserProfileInfo
        _navigator = New ExportWizardNavigator(pnlHolder, UserProfInfoObject)
    End Sub

    Public Property UserProfInfoObject() As UserProfileInfo
        Get
            Return objUserProfileInfo
        End Get
        Set(ByVal Value As UserProfileInfo)
            objUserProfileInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets a caller pass an existing profile, so the wizard's pages and the save work on that
    ''' caller's object.
    ''' </summary>
    Public Sub New(ByVal objUserInfoObject As UserProfileInfo)
        MyBase.New()

        SyncLock weakRefs
            weakRefs.Add(New WeakReference(Me))
        End SyncLock

        UserProfInfoObject = objUserInfoObject
        InitializeComponent()
        ' Must follow InitializeComponent, because the navigator is handed pnlHolder, which that
        ' call creates.
        _navigator = New ExportWizardNavigator(pnlHolder, UserProfInfoObject)
    End Sub

    Private Sub EventHandler_ViewActivated(ByVal sender As Object, ByVal e As Pelvera.Office.Application.UI.ViewActivatedEventArgs) Handles _navigator.ViewActivated
        Dim sMsg As String = String.Empty
        Dim formView As Pelvera.Office.Application.UI.FormView

        sMsg = "Step " & (e.CurrentStep + 1) & " of " & (e.MaxStep + 1) & ": "

        ' CType throws if e.View is not a FormView; formView is Nothing only when e.View is
        ' Nothing.
        formView = CType(e.View, Pelvera.Office.Application.UI.FormView)
        sMsg = String.Empty

        ' The view's own title and description replace the step heading; the step text built above
        ' is discarded.
        If (Not formView Is Nothing) Then
            lblStep.Text = formView.Title
            lblDescription.Text = formView.Description

            Dim transition As Pelvera.Office.Application.UI.IWizardViewTransition
            transition = CType(e.View, Pelvera.Office.Application.UI.IWizardViewTransition)

            ' The view cast here must also implement IWizardViewTransition; its four flags decide
            ' which buttons are usable on this page.
            cmdFinish.Enabled = transition.SupportsFinish
            cmdClose.Enabled = transition.SupportsCancel
            cmdBack.Enabled = transition.SupportsBack
            cmdNext.Enabled = transition.SupportsNext

        Else
            ' With no view, every button is disabled except Next, so Next is the only way forward.
            cmdFinish.Enabled = False
            cmdClose.Enabled = False
            cmdBack.Enabled = False
            cmdNext.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Clears earlier rows for the profile name so that the inserts cmdFinish_Click makes
    ''' afterwards replace the saved profile instead of adding to it.
    ''' </summary>
    Private Function SaveProfileNameAndLocation(ByVal sProfileName As String, ByVal sDBPath As String, ByVal sLogFilePath As String) As Boolean
        Dim objADOXConnection As Object = Nothing

        Dim bReturn As Boolean
        bReturn = False
        'Database connection...
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            bReturn = OpenConnection(objADOXConnection, sDBPath)
        Else
            bReturn = OpenDBConnectionEx(objADOXConnection, sDBPath)
        End If

        If bReturn Then
            ' Details rows are deleted before the profile row. Both statements match on the same
            ' name, because the caller passes UserProfInfoObject.ProfileName as sProfileName.
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                'Delete profile details table...
                objADOXConnection.Execute("DELETE FROM [tblUserSavedProfileDetails]" & _
                            " WHERE [Profile Name] = " & DomainScanFunctions.Quotes(sProfileName), , mGlob.adExecuteNoRecords)

                'Delete profile table...
                objADOXConnection.execute("DELETE FROM [tblUserSavedProfiles]" & _
                            " WHERE [Profile Name] = " & DomainScanFunctions.Quotes(UserProfInfoObject.ProfileName), , mGlob.adExecuteNoRecords)
            Else
                'Delete profile details table...
                objADOXConnection.Execute("DELETE FROM [SCPRUSERtblUserSavedProfileDetails]" & _
                            " WHERE [Profile Name] = " & DomainScanFunctions.Quotes(sProfileName), , mGlob.adExecuteNoRecords)

                'Delete profile table...
                objADOXConnection.execute("DELETE FROM [SCPRUSERtblUserSavedProfiles]" & _
                            " WHERE [Profile Name] = " & DomainScanFunctions.Quotes(UserProfInfoObject.ProfileName), , mGlob.adExecuteNoRecords)
            End If

        End If
        ' The close runs whether or not the open succeeded.
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(objADOXConnection)
        Else
            CloseDBConnectionEx(objADOXConnection)
        End If
    End Function

    ''' <summary>
    ''' Opens a connection to sDBPath and runs sQuery with no records returned, then closes the
    ''' connection through the routine that matches the back end.
    ''' </summary>
    Private Function SaveServersIntoDB(ByVal sDBPath As String, ByVal sProfileName As String, ByVal sQuery As String) As Boolean
        Dim bReturn As Boolean
        Dim objADOXConnection As Object = Nothing
        bReturn = False

        'Database connection...
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            bReturn = OpenConnection(objADOXConnection, sDBPath)
        Else
            bReturn = OpenDBConnectionEx(objADOXConnection, sDBPath)
        End If

        If bReturn Then
            objADOXConnection.Execute(sQuery, , mGlob.adExecuteNoRecords)
        End If

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(objADOXConnection)
        Else
            CloseDBConnectionEx(objADOXConnection)
        End If
    End Function

    ''' <summary>
    ''' Inserts one row into the profile-details table. It returns True only after Update succeeds,
    ''' and returns False if the connection or recordset fails to open or any error is raised.
    ''' </summary>
    Private Function SaveUserProfileDetails(ByVal sProfileName As String, ByVal objUserProfileInfo As UserProfileInfo, ByVal sAccountName As String, ByVal arrAccountTypeAndName As List(Of String)) As Boolean

        ' Any runtime error jumps to ErrHandler, which logs it and resumes at Exit_Function, so
        ' the caller gets False and never sees an exception.
        On Error GoTo ErrHandler
        Dim bReturn As Boolean
        Dim objADOXConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        bReturn = False 'Did not update the database

        'Database connection...
        Dim bDBOpen As Boolean
        Dim bADOXRecordSet As Boolean
        bDBOpen = False
        bADOXRecordSet = False
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' Uses the form field's DatabasePath; cmdFinish_Click passes that same object as the
            ' objUserProfileInfo argument.
            bDBOpen = OpenConnection(objADOXConnection, Me.objUserProfileInfo.DatabasePath)
        Else
            bDBOpen = OpenDBConnectionEx(objADOXConnection, Me.objUserProfileInfo.DatabasePath)
        End If

        If bDBOpen Then

            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ' WHERE 1=2 matches no rows, so this opens an empty recordset that has the table's
                ' columns, used only to append a new row.
                bADOXRecordSet = OpenRecordSet(objADORecordset, "SELECT * FROM [tblUserSavedProfileDetails]" & _
                                    " WHERE 1=2", objADOXConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            Else
                bADOXRecordSet = OpenRecordsetEx(objADOXConnection, objADORecordset, "SELECT * FROM [SCPRUSERtblUserSavedProfileDetails]" & _
                                    " WHERE 1=2")
            End If

            If bADOXRecordSet Then
                Dim sAccTypeName As String = String.Empty
                Dim sHostName As String = String.Empty
                Dim sDomain As String = String.Empty

                ' Fields not set below keep the values the database supplies for a new row.
                objADORecordset.AddNew()
                objADORecordset("Profile Name") = objUserProfileInfo.ProfileName
                objADORecordset("Profile Type") = objUserProfileInfo.ScanProfileMode

                If (Not String.IsNullOrEmpty(objUserProfileInfo.SelectedScanProfileName)) Then
                    objADORecordset("Scan Profile Name") = objUserProfileInfo.SelectedScanProfileName
                Else
                    objADORecordset("Scan Profile Name") = String.Empty
                End If

                objADORecordset("Account Name") = sAccountName
                ' For example, {"User", "\\SRV01"} gives Account Type "User" and Host Name
                ' "SRV01". An empty list leaves both columns as empty strings, and a one-item list
                ' leaves Host Name empty.
                If (arrAccountTypeAndName.Count > 0) Then
                    sAccTypeName = arrAccountTypeAndName.Item(0).ToString
                    If (arrAccountTypeAndName.Count >= 2) Then
                        sHostName = arrAccountTypeAndName.Item(1).ToString
                    End If

                    ' VB string literals have no escapes, so "\\" is two backslash characters and
                    ' Remove(0, 2) drops both.
                    If (sHostName.StartsWith("\\")) Then
                        sHostName = sHostName.Remove(0, 2)
                    End If

                End If
                If (Not String.IsNullOrEmpty(sAccTypeName)) Then
                    objADORecordset("Account Type") = sAccTypeName
                Else
                    objADORecordset("Account Type") = String.Empty
                End If
                If (Not String.IsNullOrEmpty(sHostName)) Then
                    objADORecordset("Host Name") = sHostName
                Else
                    objADORecordset("Host Name") = String.Empty
                End If

                ' bReturn becomes True only after this Update, so a failure here leaves it False.
                objADORecordset.Update()

                bReturn = True 'Updated
            End If
        End If

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(objADOXConnection)
        Else
            CloseDBConnectionEx(objADOXConnection)
        End If

' Reached on both the normal path and by Resume from ErrHandler, so the return value and the
' closing of the recordset and connection happen on either path.
Exit_Function:
        SaveUserProfileDetails = bReturn
        If Not objADORecordset Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objADORecordset, True)
            Else
                CloseRecordsetEx(objADORecordset)
            End If
        End If

        If Not objADOXConnection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objADOXConnection)
            Else
                CloseDBConnectionEx(objADOXConnection)
            End If
        End If

        Exit Function

' Logging is skipped when no error log file name is set; the failure is still reported through the
' False return.
ErrHandler:
        If Not DomainScanFunctions.ISEmpty(Me.objUserProfileInfo.ErrorLogFileName) Then
            DomainScanFunctions.WriteToLogFile(Me.objUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "SaveUserProfileDetails", Nothing)
        End If
        bReturn = False

        ' Resume clears the error state and continues at the cleanup code instead of leaving the
        ' function from here.
        Resume Exit_Function
    End Function

    ''' <summary>
    ''' Inserts one row into the saved-profiles table, carrying the version and the account-type
    ''' flags along with the given host and domain. cmdFinish_Click calls it once per server and
    ''' once with both strings empty. It returns True only after Update succeeds.
    ''' </summary>
    Private Function SaveProfileInDB(ByVal objUserProfileInfo As UserProfileInfo, ByVal sHostName As String, ByVal sDomainName As String) As Boolean

        On Error GoTo ErrHandler
        Dim bReturn As Boolean
        Dim bDBOpen As Boolean
        Dim objADOXConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        bReturn = False 'Did not update the database
        bDBOpen = False

        'Database connection...
        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            bDBOpen = OpenConnection(objADOXConnection, objUserProfileInfo.DatabasePath)
        Else
            bDBOpen = OpenDBConnectionEx(objADOXConnection, objUserProfileInfo.DatabasePath)
        End If

        If bDBOpen Then
            Dim bADOXRecordSet As Boolean
            bADOXRecordSet = False
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                ' The same empty-recordset approach as in SaveUserProfileDetails: no rows are
                ' read, and the recordset is used only to append.
                bADOXRecordSet = OpenRecordSet(objADORecordset, "SELECT * FROM [tblUserSavedProfiles]" & _
                                    " WHERE 1=2", objADOXConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
            Else
                bADOXRecordSet = OpenRecordsetEx(objADOXConnection, objADORecordset, "SELECT * FROM [SCPRUSERtblUserSavedProfiles]" & _
                                    " WHERE 1=2")
            End If

            If bADOXRecordSet Then

                objADORecordset.AddNew()
                objADORecordset("Profile Name") = objUserProfileInfo.ProfileName
                objADORecordset("Profile Type") = objUserProfileInfo.ScanProfileMode

                If (Not String.IsNullOrEmpty(objUserProfileInfo.SelectedScanProfileName)) Then
                    objADORecordset("Scan Profile Name") = objUserProfileInfo.SelectedScanProfileName
                Else
                    objADORecordset("Scan Profile Name") = String.Empty
                End If

                objADORecordset("Version") = objUserProfileInfo.ProductVersion
                objADORecordset("Is UserAccount") = objUserProfileInfo.IsUserAccount
                objADORecordset("Is LocalGroup") = objUserProfileInfo.IsLocalGroup
                objADORecordset("Is GlobalGroup") = objUserProfileInfo.IsGlobalGroup
                ' The columns take the parameters in their declared order, host name first and
                ' then domain name, exactly as the caller passes them.
                objADORecordset("Host Name") = sHostName
                objADORecordset("Domain Name") = sDomainName

                objADORecordset.Update()

                ' Any error raised before this point leaves bReturn False, so the caller clears
                ' bSaved.
                bReturn = True 'Updated
            End If
        End If

        If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            CloseConnection(objADOXConnection)
        Else
            CloseDBConnectionEx(objADOXConnection)
        End If

' Cleanup is shared by the success path and the error path, in the same way as in
' SaveUserProfileDetails.
Exit_Function:
        SaveProfileInDB = bReturn
        If Not objADORecordset Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(objADORecordset, True)
            Else
                CloseRecordsetEx(objADORecordset)
            End If
        End If

        If Not objADOXConnection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(objADOXConnection)
            Else
                CloseDBConnectionEx(objADOXConnection)
            End If
        End If

        Exit Function

' The error is logged under the name "SaveProfileInDB" with the module name, and only when an
' error log file name is set.
ErrHandler:
        If Not DomainScanFunctions.ISEmpty(Me.objUserProfileInfo.ErrorLogFileName) Then
            DomainScanFunctions.WriteToLogFile(Me.objUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End If
        bReturn = False

        Resume Exit_Function
    End Function

#End Region

End Class
End Namespace
