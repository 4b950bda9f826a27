' Runs the application's startup and shutdown steps around the shared connection state held in
' ADConnectionManager and mGlob. Startup checks required DLLs, shows a splash form and makes the
' Export and Settings folders. It then creates or reads SQLServerDetails.xml to pick the back-end
' database, the authentication mode and the enumeration mode, and loads ConnectionDetails.xml.
' Shutdown writes ConnectionDetails.xml back to the same Settings folder, so the two handlers
' share that file across runs. Settings must exist before any of these XML files is read or
' written.
Imports System.IO
Imports NTFSAuditorCommon
Imports ReportScheduling

Namespace My
Partial Friend Class MyApplication

    ''' <summary>
    ''' Saves to the same ConnectionDetails.xml that ReadExistingConnection loads at startup, so the
    ''' connection state carries over to the next run.
    ''' </summary>
    Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        StartupHelpers.WriteExistingConnection(Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"))
    End Sub

    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        Dim evalComponent As New Activation.LicenseManager()
        Try
            ' A failed DLL check ends the process at once, before the splash form or any folders
            ' are created.
            If Not StartupHelpers.CheckRequiredDlls() Then
                End
            End If
            Err.Clear()
            If Err.Number > 0 Or evalComponent Is Nothing Then
                MsgBox("Unable to create evaluation component.", MsgBoxStyle.Critical, "NTFS Security Auditor")
                End
            End If
            My.Forms.frmSplash.Show()
            If Not Directory.Exists(mGlob.CurrentPath("Export", True)) Then
                MkDir(mGlob.CurrentPath("Export", True))
            End If
            ' Creating Settings here has to come before the XML steps below, since every settings
            ' path is combined under this folder.
            If Not Directory.Exists(mGlob.CurrentPath("Settings", True)) Then
                MkDir(mGlob.CurrentPath("Settings", True))
            End If
            If Not File.Exists(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")) Then
                ' On first run the settings file is written with the MDB back end and empty server
                ' details, and IsFirstTimeLoad is raised.
                DatabaseHelper.CheckandCreateDatabaseSettings(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode)
                NTFSAuditorCommon.mGlob.IsFirstTimeLoad = True
            End If
            Dim useWindowsAuth As Boolean = False
            ' Only the "MDB" result selects the local database; any other value selects SQL Server.
            Select Case StartupHelpers.FindDatabase(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), useWindowsAuth, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName)
                Case "MDB"
                    ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                Case Else
                    ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
            End Select
            ' SQL Server authentication takes the password stored for the user's profile;
            ' Windows authentication needs no password.
            If Not useWindowsAuth Then
                ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.SQLAuthentication
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
            Else
                ADConnectionManager.CurrentAuthMode = NTFSAuditorCommon.mGlob.AuthenticationMode.WindowsAuthentication
            End If
            ' Raises first-time load when SQL Server is used with SQL authentication and the
            ' server name, user name or password is empty, for example a stored server and user
            ' whose profile has no password.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL AndAlso Not useWindowsAuth AndAlso (String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserPassword)) Then
                NTFSAuditorCommon.mGlob.IsFirstTimeLoad = True
            End If
            ' Runs after the back end and authentication are chosen and reads the enumeration mode
            ' from the same settings file.
            StartupHelpers.FindEnumMode(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), ADConnectionManager.EnumerationMode)
            NTFSAuditorCommon.mGlob.CheckEval(False)
            My.Forms.frmSplash.Close()
            My.Forms.frmSplash.Show()
            StartupHelpers.CheckMDAC()
            mGlob.WriteToLog(0, "", "", "")
            StartupHelpers.Initialize()
            StartupHelpers.ReadExistingConnection(Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"))
            ' Sets the last tree refresh one day back, so noon today becomes noon yesterday.
            DatabaseHelper.TreeLastRefreshed = DateAdd(DateInterval.Day, -1, Now)
            My.Forms.frmSplash.Close()
            My.Forms.frmSplash = Nothing
        Catch ex As Exception
            ' Any exception raised during startup is logged under "Main Startup" with the Err
            ' number and description, and the application then ends.
            mGlob.WriteToLog(Err.Number, Err.Description, "Main Startup", "Application startup Event")
            End
        End Try
    End Sub

    ''' <summary>
    ''' These handlers are empty and add no handling for a second launch or an unhandled exception.
    ''' </summary>
    Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
    End Sub

    Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
    End Sub

End Class
End Namespace
