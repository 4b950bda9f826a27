' Controls the uninstall wizard's startup and shutdown. Startup prepares the process (working
' folder, thread exception handler, visual styles) and creates the error log writer. It cancels
' the launch when that writer fails or when the main or scheduler process is running. Shutdown
' checks _uninstallRequested, which is set elsewhere; if it is True, shutdown starts the Windows
' Installer removal and deletes the error log and the desktop shortcut. The writer is kept in
' _errorLogWriter so that shutdown can close it before deleting its file. Both exception handlers
' show the error and write it to the active log.
Imports Pelvera.Office.Application.WindowsManagement
Imports Pelvera.Office.Application.Logging

Imports System.Threading

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ApplicationServices

Imports DatabaseAccess

Namespace My

Partial Friend Class MyApplication

    Private _errorLogWriter As IErrorLogWriter

    ''' <summary>
    ''' This flag is read only in OnShutdown, and nothing is removed unless it is True when the
    ''' application closes.
    ''' </summary>
    Friend _uninstallRequested As Boolean = False

    Private Sub OnShutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        If (_uninstallRequested = True) Then
            Try
                ' MsiExec gets the fixed product code and /qr, so the removal shows a reduced user
                ' interface.
                WindowsInstaller.Start("MsiExec.exe", "/uninstall {50281CAF-FEED-4A15-AB00-DBDDD850CB9B} /qr")

                If System.IO.File.Exists(NTFSAuditorCommon.mGlob.RetrieveDataFromConfiguration & "\NTFSSecurityAuditorErrorLog.txt") = True Then
                    ' The writer is closed first so the log file is released before it is deleted.
                    ErrorLog.CloseErrorLogWriter(_errorLogWriter)
                    System.IO.File.Delete(NTFSAuditorCommon.mGlob.RetrieveDataFromConfiguration & "\NTFSSecurityAuditorErrorLog.txt")
                End If

                If System.IO.File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & PRODUCT_VERSION_SHORTCUT) = True Then
                    System.IO.File.Delete(System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & PRODUCT_VERSION_SHORTCUT)
                End If

            Catch ex As Exception
                ' If starting the installer or deleting a file throws, the user is told to remove
                ' the product by hand and Add/Remove Programs is opened. A failure to open it is
                ' ignored.
                MessageBox.Show("NTFS Security Auditor Uninstall Wizard is unable to invoke Windows Installer program to remove NTFS Security Auditor application" & vbNewLine & vbNewLine & ex.Message & "Please uninstall NTFS Security Auditor application manually using 'Add/Remove programs' applet available in the Control Panel", "NTFS Security Auditor Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Try
                    WindowsInstaller.Start("control.exe", "appwiz.cpl")
                Catch
                End Try
            End Try
        End If
    End Sub

    Private Sub OnStartup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        'set the current directory
        System.Environment.CurrentDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)

        'Register for unhandled exceptions
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf OnThreadException

        'Disable the cross-thread call checks
        Control.CheckForIllegalCrossThreadCalls = False

        'Enable the window themes 
        System.Windows.Forms.Application.EnableVisualStyles()

        'Get the application version
        GetApplicationVersion()

        'create the error log writer
        Dim bFallBack As Boolean = CreateErrorLogWriter()


        ' Without a log writer the wizard does not start at all.
        If bFallBack = False Then
            e.Cancel = True
            Exit Sub
        End If


        If EnsureApplicationInstanceRunning() = True Then
            MessageBox.Show("Uninstall Wizard is unable to proceed as NTFS Security Auditor application is running currently. Close all NTFS Security Auditor application instances and try again.", "NTFS Security Auditor Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Exit Sub
        End If


    End Sub

    Private Sub GetApplicationVersion()
        Dim oFileVersionInfo As System.Diagnostics.FileVersionInfo = Nothing

        'get the version information of the executable
        Try
            oFileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Windows.Forms.Application.ExecutablePath)
        Catch ex As Exception
            oFileVersionInfo = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the writer is created and all of its properties are set without
    ''' error. The log folder comes from the same configuration lookup that OnShutdown uses to find
    ''' the log file.
    ''' </summary>
    Private Function CreateErrorLogWriter() As Boolean
        Dim bFallBack As Boolean = False
        Try
            _errorLogWriter = ErrorLog.CreateErrorLogWriter(LogFileType.Text)
            _errorLogWriter.ProductName = "NTFSSecurityAuditor"
            _errorLogWriter.ProductLongName = "NTFS Security Auditor"
            _errorLogWriter.ProductVersion = PRODUCT_VERSION_NUMBER
            _errorLogWriter.ErrorLogPath = NTFSAuditorCommon.mGlob.RetrieveDataFromConfiguration

            bFallBack = True
        Catch ex As Exception
            bFallBack = False
        End Try

        Return bFallBack
    End Function

    ''' <summary>
    ''' Returns True when a process named NTFSSecurityAuditor or NTFSSecurityAuditorSchedule is
    ''' found. It also returns True when the lookup throws, so a process list that cannot be read
    ''' still blocks the wizard. A first match skips the second lookup through Exit Try.
    ''' </summary>
    Public Function EnsureApplicationInstanceRunning() As Boolean
        Dim bFallBack As Boolean = False

        Dim aProcess() As System.Diagnostics.Process = Nothing
        Try
            aProcess = RunningPrograms.GetProcessesByName("NTFSSecurityAuditor")
            If aProcess IsNot Nothing AndAlso aProcess.Length > 0 Then
                bFallBack = True
                Exit Try
            End If

            aProcess = Nothing
            aProcess = RunningPrograms.GetProcessesByName("NTFSSecurityAuditor" & "Schedule")
            If aProcess IsNot Nothing AndAlso aProcess.Length > 0 Then
                bFallBack = True
            End If
        Catch ipex As InvalidOperationException
            bFallBack = True
            ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "EnsureApplicationInstanceRunning", ipex.Message)
        Catch ex As Exception
            bFallBack = True
            ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "EnsureApplicationInstanceRunning", ex.Message)
        End Try

        Return bFallBack
    End Function

    ''' <summary>
    ''' Handles exceptions on the Windows Forms UI thread. It shows the message, logs it only when
    ''' an active log writer exists, and swallows any error raised while doing so.
    ''' </summary>
    Private Sub OnThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Try
            Dim ex As Exception = e.Exception
            MessageBox.Show("The following error occurred: " & vbNewLine & vbNewLine & ex.Message, "NTFS Security Auditor Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            'log the exception 
            If ErrorLog.ActiveErrorLogWriter IsNot Nothing Then
                ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "OnThreadException", ex)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Gives the same treatment to exceptions that the application framework reports as unhandled.
    ''' </summary>
    Private Sub OnUnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        Try
            Dim ex As Exception = e.Exception
            MessageBox.Show("An unhandled exception occurred: " & vbNewLine & vbNewLine & ex.Message, "NTFS Security Auditor Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            'log the exception 
            If ErrorLog.ActiveErrorLogWriter IsNot Nothing Then
                ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "OnUnhandledException", ex)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class

End Namespace
