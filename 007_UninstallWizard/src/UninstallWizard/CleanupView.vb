' Runs the uninstall cleanup step of a wizard. Start locks the navigation buttons and moves the
' work to a background thread. That thread reads saved database settings, removes scheduled tasks
' and stored domain credentials, drops the per-machine SQL Server databases and finally deletes
' working files and folders. GetDatabaseInfo must run first, because it fills the shared
' ADConnectionManager server name, user, password and auth mode that every SQL connection helper
' here reads. Status text reaches the form through the ProcessStatusUpdate event, which the view
' handles itself and marshals onto the UI thread.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports Pelvera.Office.Application.UI
Imports NTFSAuditorCommon
Imports Pelvera.Office.Application.Schedule
Imports Pelvera.Office.Application.WindowsManagement
Imports Pelvera.Office.Application.Logging

Namespace UninstallWizard
''' <summary>
''' Wizard page with no Next step. Back, Cancel and Finish start enabled, Start turns all three off,
''' and only Finish is turned on again when the worker ends.
''' </summary>
Friend Class CleanupView : Inherits Pelvera.Office.Application.UI.FormView
    Implements IWizardViewTransition
    Implements IProcessStatusUpdatable

    ''' <summary>
    ''' Cleanup options. Either CleanupScheduleTasks or CleanupWorkerFiles enables task removal,
    ''' while file and folder deletion depends on CleanupWorkerFiles alone.
    ''' </summary>
    Dim _mWizardManager As NTFSAuditorTaskCleaner.CleanupSettings
    ''' <summary>
    ''' Told that the work has ended from DoCleanup's Finally block, so it is called whether the
    ''' cleanup succeeded or threw.
    ''' </summary>
    Dim _processManager As UninstallWizard.Core.IFinishable
    ''' <summary>
    ''' Backing flags for the Supports* properties. Start clears all three, and DoCleanup sets only
    ''' _supportsFinish back, so Back and Cancel stay off after cleanup.
    ''' </summary>
    Dim _supportsCancel As Boolean = True
    Dim _supportsFinish As Boolean = True
    Dim _supportsBack As Boolean = True
    ''' <summary>
    ''' Only stores the settings and the process manager; no cleanup begins until Start is called.
    ''' </summary>
    Friend Sub New(ByVal title As String, ByVal managerSettings As NTFSAuditorTaskCleaner.CleanupSettings, ByVal processManager As UninstallWizard.Core.IFinishable)
        MyBase.New(title)
        _mWizardManager = managerSettings
        _processManager = processManager
        Me.InitializeComponent()
    End Sub

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return _supportsCancel
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return _supportsFinish
        End Get
    End Property

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return _supportsBack
        End Get
    End Property

    ''' <summary>
    ''' Always False, so the wizard can only leave this page through Finish, or through Back and
    ''' Cancel before Start runs.
    ''' </summary>
    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Going back from this page never triggers validation.
    ''' </summary>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Office.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The flags are cleared and the invalidate request is sent before the thread starts, so the
    ''' buttons are already off while the worker may be running. This Try covers only setup and
    ''' thread creation; exceptions inside DoCleanup happen on the worker thread and never reach
    ''' this Catch.
    ''' </summary>
    Public Sub Start()
        Try
            CleanupProgress.Visible = True
            _supportsCancel = False
            _supportsFinish = False
            _supportsBack = False
            ' Sent after the three flags are cleared, so whatever the navigator reads from this
            ' view already has Back, Cancel and Finish off.
            Me.Navigator.SendInvalidateRequest(Me)
            Me.Refresh()
            ' The cleanup runs off the UI thread. Its status text returns through
            ' updatableObject_ProcessStatusUpdate, which invokes onto the form before touching
            ' controls.
            Dim MyThread As New Threading.Thread(New Threading.ThreadStart(AddressOf DoCleanup))
            MyThread.Start()
        Catch ex As Exception
            Dim ExcMsgAdd As String = String.Empty
            ' The inner message goes after a blank line, e.g. outer "A" with inner "B" shows "A",
            ' an empty line, then "B".
            If ex.InnerException IsNot Nothing Then ExcMsgAdd = vbNewLine & vbNewLine & ex.InnerException.Message
            MessageBox.Show(ex.Message & ExcMsgAdd, "NTFS Security Auditor Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
  

    ''' <summary>
    ''' Runs on the worker thread. If the database settings cannot be read, nothing else runs.
    ''' Otherwise task and credential cleanup both run, and file deletion follows only when both
    ''' returned True, so working files are kept whenever either earlier step reported a failure.
    ''' </summary>
    Public Sub DoCleanup()
        Try
            Dim blnISchedTaskClean As Boolean
            Dim blnIProfileClean As Boolean


            Dim Ret As Boolean = GetDatabaseInfo()
            If Ret = True Then
                ' Both cleanups are called before either result is checked, so a failed task
                ' cleanup does not skip credential removal.
                blnISchedTaskClean = CleanScheduledTasks()
                blnIProfileClean = CleanStoredUserProfiles()
                If blnISchedTaskClean Then
                    If blnIProfileClean Then
                        CleanTaskEntries()
                    End If
                End If
            End If          

        Catch ex As Exception
            ' The Finally block still runs before this exception leaves the method, so Finish is
            ' re-enabled and _processManager.Finish is called on this path too.
            Throw New ApplicationException("Could not complete the cleanup process", ex)

        Finally
            ' Set before Finish is called, so anything reading SupportsFinish during that call
            ' already sees True.
            _supportsFinish = True
            _processManager.Finish()

        End Try
    End Sub

    ''' <summary>
    ''' Lists task names from a table in the per-machine SQL Server database and deletes each
    ''' existing scheduled task that is not running, through a late-bound COM object. Returns False
    ''' if the query or any single deletion failed. Returns True when the connection cannot be
    ''' opened, so an unreachable database counts as nothing to clean.
    ''' </summary>
    Function CleanScheduledTasksSQL() As Boolean
        Dim blnRetVal As Boolean = True
        Dim objAudScheduleManager As Object
        Dim dtbResultTable As DataTable = Nothing
        Dim objDataRow As DataRow = Nothing
        Dim strJobName As String = String.Empty
        Dim objSQLC As SqlClient.SqlConnection = Nothing
        Dim daChildTable As SqlClient.SqlDataAdapter = Nothing
        Dim dsChildSet As DataSet = Nothing
        Dim strTaskDB As String
        ' The database name is a fixed prefix, a hyphen and the computer name, e.g. a machine
        ' named PC01 gives a name ending in "-PC01".
        strTaskDB = "NTFSSecurityAuditor" & "-" & My.Computer.Name

        Try

            If (OpenSQLConnection(objSQLC, strTaskDB)) Then
                ' Either option is enough to remove tasks.
                If _mWizardManager.CleanupScheduleTasks Or _mWizardManager.CleanupWorkerFiles Then
                    OnProcessStatusUpdate("Cleaning up scheduled tasks...")
                    daChildTable = New SqlClient.SqlDataAdapter("Select * From [InfotblScheduleMain]", objSQLC)
                    dsChildSet = New DataSet
                    daChildTable.Fill(dsChildSet, "ResultTable")
                    If dsChildSet.Tables("ResultTable").Rows.Count > 0 Then
                        dtbResultTable = dsChildSet.Tables("ResultTable")
                        ' Late-bound COM object created from its ProgID, and only when there are
                        ' rows. ScheduleHandle and DeleteTask are resolved at run time.
                        objAudScheduleManager = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
                        objAudScheduleManager.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
                        For Each objDataRow In dtbResultTable.Rows
                            Try

                                strJobName = objDataRow("TaskName").ToString
                                ' Rows with an empty name or a task that does not exist are
                                ' skipped. Tasks that are currently running are left in place by
                                ' the next check.
                                If Not String.IsNullOrEmpty(strJobName) AndAlso ScheduleTaskSettings.IsTaskExists(strJobName, False) Then
                                    If Not ScheduleTaskSettings.IsTaskRunning(strJobName) Then
                                        OnProcessStatusUpdate(String.Format("Deleting scheduled task '{0}'", strJobName))
                                        objAudScheduleManager.DeleteTask(strJobName)
                                    End If
                                End If
                            Catch ex As Exception
                                ' A failure on one row marks the result False and is logged with
                                ' the task name, but the loop continues with the next row.
                                blnRetVal = False
                                ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", strJobName, ex.Message)
                            End Try
                        Next
                    End If
                End If
            End If
            ' Closed here and again in Finally. CloseSQLConnection only acts on an Open
            ' connection, so the second call does nothing when this one succeeded.
            CloseSQLConnection(objSQLC, False)
        Catch ex As Exception
            blnRetVal = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", ex.Message)

        Finally
            ' Only the result table is disposed; the adapter and data set are just released.
            If dtbResultTable IsNot Nothing Then
                dtbResultTable.Dispose()
            End If
            dtbResultTable = Nothing
            dsChildSet = Nothing
            daChildTable = Nothing
            CloseSQLConnection(objSQLC, False)
        End Try


        Return blnRetVal
    End Function


    ''' <summary>
    ''' Removes the saved domain-password credential for every profile GetProfiles returns. A
    ''' failure on one profile is logged with its name, and the remaining profiles are still
    ''' processed. Returns False if listing or any deletion failed.
    ''' </summary>
    Function CleanStoredUserProfiles() As Boolean

        Dim blnRetVal As Boolean = True

        Dim strProfiles As List(Of String)
        ' This empty list is replaced by GetProfiles' result before it is used.
        strProfiles = New List(Of String)

        Try
            OnProcessStatusUpdate("Deleting stored user profiles...")
            strProfiles = ProfileManagment.GetProfiles()

            For Each StrProfile As String In strProfiles
                Try
                    OnProcessStatusUpdate("Deleting stored user profile " & StrProfile & "'")
                    ' Only the DomainPassword credential type is checked and removed. Other
                    ' credential types stored under the same name are not touched.
                    If StoredCredential.Exists(StrProfile, StoredCredentialType.DomainPassword) Then
                        StoredCredential.Delete(StrProfile, StoredCredentialType.DomainPassword)
                    End If
                Catch ex As Exception
                    blnRetVal = False
                    ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanStoredUserProfiles", StrProfile, ex.Message)
                End Try

            Next
        Catch ex As Exception
            blnRetVal = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanStoredUserProfiles", ex.Message)
        Finally
            strProfiles = Nothing


        End Try

        Return blnRetVal
    End Function


    ''' <summary>
    ''' Does nothing unless CleanupWorkerFiles is set. Empties and removes the report configuration
    ''' folder and the common application data folder. Any exception stops the remaining deletions
    ''' and is only logged, so DoCleanup never learns of it. Finally moves the process working
    ''' directory to the Desktop, off any folder removed here.
    ''' </summary>
    Sub CleanTaskEntries()

        If _mWizardManager.CleanupWorkerFiles Then
            Try
                Dim strReportConfigFolder As String
                Dim strmdbFile As String
                Dim strFile As String
                Dim strARKFiles As String
                Dim strSRCFiles As String
                Dim strLSTFiles As String
                Dim strDATFiles As String
                Dim strCSVFiles As String
                Dim strDir As String
                Dim strSubDir As String
                Dim strSubDirLvl2 As String
                Dim strSubDirLvl2File As String
                Dim strDirFiles As String

                Dim strLocalMDBFile As String
                Dim strLocalFile As String
                Dim strLocalARKFiles As String
                Dim strLocalSRCFiles As String
                Dim strLocalLSTFiles As String
                Dim strLocalDATFiles As String
                Dim strLocalCSVFiles As String
                Dim strLocalDir As String

                OnProcessStatusUpdate("Deleting Report settings information...")
                ' Returns the report configuration folder path; the task database file ArkInfo.src
                ' lives directly inside it.
                strReportConfigFolder = mGlob.RetrieveDataFromConfiguration

                ' These two named files are removed first, although the later *.src and * passes
                ' would match them as well.
                If File.Exists(strReportConfigFolder & "\ArkInfo.src") Then
                    File.Delete(strReportConfigFolder & "\ArkInfo.src")
                End If

                If File.Exists(strReportConfigFolder & "\NTFSSecurityAuditorErrorLog.Log") Then
                    File.Delete(strReportConfigFolder & "\NTFSSecurityAuditorErrorLog.Log")

                End If
                If Directory.Exists(strReportConfigFolder) Then

                    ' The per-extension passes only set the order of deletion, because the "*"
                    ' pass below removes every remaining top-level file anyway. The loop variable
                    ' names do not match the patterns they hold, e.g. strARKFiles walks *.src
                    ' files.
                    For Each strmdbFile In Directory.GetFiles(strReportConfigFolder, "*.mdb")
                        File.Delete(strmdbFile)
                    Next
                    For Each strFile In Directory.GetFiles(strReportConfigFolder, "*.ark")
                        File.Delete(strFile)
                    Next
                    For Each strARKFiles In Directory.GetFiles(strReportConfigFolder, "*.src")
                        File.Delete(strARKFiles)
                    Next
                    For Each strSRCFiles In Directory.GetFiles(strReportConfigFolder, "*.lst")
                        File.Delete(strSRCFiles)
                    Next
                    For Each strLSTFiles In Directory.GetFiles(strReportConfigFolder, "*.dat")
                        File.Delete(strLSTFiles)
                    Next
                    For Each strDATFiles In Directory.GetFiles(strReportConfigFolder, "*.csv")
                        File.Delete(strDATFiles)
                    Next
                    For Each strCSVFiles In Directory.GetFiles(strReportConfigFolder, "*")
                        File.Delete(strCSVFiles)
                    Next
                    ' With AllDirectories, the whole list is fetched up front and includes nested
                    ' folders that an earlier iteration has already deleted recursively. The
                    ' Directory.Exists checks skip those entries instead of throwing.
                    For Each strDir In Directory.GetDirectories(strReportConfigFolder, "*", SearchOption.AllDirectories)
                        If Directory.Exists(strDir) Then
                            For Each strSubDir In Directory.GetDirectories(strDir, "*", SearchOption.AllDirectories)
                                If Directory.Exists(strSubDir) Then
                                    For Each strSubDirLvl2 In Directory.GetFiles(strSubDir, "*")
                                        File.Delete(strSubDirLvl2)
                                    Next
                                End If
                                If Directory.Exists(strSubDir) Then
                                    ' The recursive delete removes the subfolder together with
                                    ' anything still inside it.
                                    Directory.Delete(strSubDir, True)
                                End If
                            Next
                        End If

                        If Directory.Exists(strDir) Then
                            For Each strSubDirLvl2File In Directory.GetFiles(strDir, "*")
                                File.Delete(strSubDirLvl2File)
                            Next

                        End If
                        If Directory.Exists(strDir) Then
                            Directory.Delete(strDir, True)
                        End If

                    Next
                    ' A further recursive pass removes any subfolders still present after the
                    ' nested loop above.
                    For Each strDirFiles In Directory.GetDirectories(strReportConfigFolder, "*", SearchOption.AllDirectories)
                        If Directory.Exists(strDirFiles) Then
                            Directory.Delete(strDirFiles, True)
                        End If
                    Next

                    For Each strDirFiles In Directory.GetDirectories(strReportConfigFolder, "*", SearchOption.AllDirectories)
                        Directory.Delete(strDirFiles, True)
                    Next

                End If
                'to remove audit task folder of common data aplication data
                If Directory.Exists(mGlob.CommonAppDataPath) Then

                    ' Same sequence for the common application data folder: extension passes, then
                    ' every file, then every subfolder recursively.
                    For Each strLocalMDBFile In Directory.GetFiles(mGlob.CommonAppDataPath, "*.mdb")
                        File.Delete(strLocalMDBFile)
                    Next
                    For Each strLocalFile In Directory.GetFiles(mGlob.CommonAppDataPath, "*.ark")
                        File.Delete(strLocalFile)
                    Next
                    For Each strLocalARKFiles In Directory.GetFiles(mGlob.CommonAppDataPath, "*.src")
                        File.Delete(strLocalARKFiles)
                    Next
                    For Each strLocalSRCFiles In Directory.GetFiles(mGlob.CommonAppDataPath, "*.lst")
                        File.Delete(strLocalSRCFiles)
                    Next
                    For Each strLocalLSTFiles In Directory.GetFiles(mGlob.CommonAppDataPath, "*.dat")
                        File.Delete(strLocalLSTFiles)
                    Next
                    For Each strLocalDATFiles In Directory.GetFiles(mGlob.CommonAppDataPath, "*.csv")
                        File.Delete(strLocalDATFiles)
                    Next
                    For Each strLocalCSVFiles In Directory.GetFiles(mGlob.CommonAppDataPath, "*")
                        File.Delete(strLocalCSVFiles)
                    Next

                    For Each strLocalDir In Directory.GetDirectories(mGlob.CommonAppDataPath, "*", SearchOption.AllDirectories)
                        Directory.Delete(strLocalDir, True)

                    Next


                End If

                ' Non-recursive Delete succeeds only on an empty folder. If anything is left, the
                ' IOException goes to the Catch and the report folder below is not removed.
                If Directory.Exists(mGlob.CommonAppDataPath) Then
                    Directory.Delete(mGlob.CommonAppDataPath)
                End If
                If Directory.Exists(strReportConfigFolder) Then
                    Directory.Delete(strReportConfigFolder)
                End If

            Catch ex As Exception
                ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanTaskEntries", ex.Message)
            Finally
                ' Runs on success and on failure, so the current directory never stays inside a
                ' folder this method removed.
                System.Environment.CurrentDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Reads task names from tblScheduleMain in the Access database file ArkInfo.src and deletes
    ''' each existing scheduled task that is not running. It then hands SQL Server tasks and
    ''' databases to CleanSQlRelatedDetails. If the file cannot be opened, the result stays True and
    ''' the SQL cleanup is skipped as well.
    ''' </summary>
    Function CleanScheduledTasks() As Boolean
        Dim blnRetVal As Boolean = True
        Dim objAudScheduleManager As Object
        Dim dtbResultTable As DataTable = Nothing
        Dim objDataRow As DataRow = Nothing
        Dim strJobName As String = String.Empty
        Dim objOLECon As OleDbConnection = Nothing
        Dim dapResultAdapter As OleDbDataAdapter = Nothing
        Dim dstResultSet As DataSet = Nothing
        Dim strOLEDBDBPath As String
        ' The Jet OLE DB connection uses this file path as its data source.
        strOLEDBDBPath = mGlob.RetrieveDataFromConfiguration & "\ArkInfo.src"

        Try

            If (OpenOLEDBConnection(objOLECon, strOLEDBDBPath)) Then
                If _mWizardManager.CleanupScheduleTasks Or _mWizardManager.CleanupWorkerFiles Then
                    OnProcessStatusUpdate("Cleaning up scheduled tasks...")
                    dapResultAdapter = New OleDbDataAdapter("Select * From tblScheduleMain", objOLECon)
                    dstResultSet = New DataSet
                    dapResultAdapter.Fill(dstResultSet, "ResultTable")
                    If dstResultSet.Tables("ResultTable").Rows.Count > 0 Then
                        dtbResultTable = dstResultSet.Tables("ResultTable")
                        objAudScheduleManager = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
                        objAudScheduleManager.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
                        For Each objDataRow In dtbResultTable.Rows
                            Try
                                strJobName = objDataRow("TaskName").ToString
                                If Not String.IsNullOrEmpty(strJobName) AndAlso ScheduleTaskSettings.IsTaskExists(strJobName, False) Then
                                    If Not ScheduleTaskSettings.IsTaskRunning(strJobName) Then
                                        OnProcessStatusUpdate(String.Format("Deleting scheduled task '{0}'", strJobName))
                                        objAudScheduleManager.DeleteTask(strJobName)
                                    End If
                                End If
                            Catch ex As Exception
                                blnRetVal = False
                                ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", strJobName, ex.Message)
                            End Try
                        Next
                    End If
                    'Remove all the SQL related details
                    'from the destination machine
                    CleanSQlRelatedDetails()

                End If
            End If
        Catch ex As Exception
            blnRetVal = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", ex.Message)

        Finally
            ' OpenOLEDBConnection assigns the connection before calling Open, so objOLECon is
            ' normally set here even when opening failed. In that case its state is Closed and
            ' nothing is closed.
            If objOLECon.State <> ConnectionState.Closed Then
                objOLECon.Close()
                objOLECon = Nothing
            End If
            If dtbResultTable IsNot Nothing Then
                dtbResultTable.Dispose()
            End If
            dtbResultTable = Nothing
            dstResultSet = Nothing
            dapResultAdapter = Nothing

        End Try

        Return blnRetVal

    End Function

    ''' <summary>
    ''' Counts rows in sys.databases whose name equals SQLDBName, connecting with that same name as
    ''' the Initial Catalog. Returns False when the connection fails, the query throws, or the count
    ''' is zero.
    ''' </summary>
    Function CheckSQLExistence(ByVal SQLDBName As String) As Boolean
        Dim blnRetVal As Boolean = False
        Dim sqlCnn As New SqlConnection
        Dim strSQLObjQuery As String = String.Empty
        Dim SQLCmd As Object = Nothing
        Dim intCount As Integer = 0
        Dim strDBname As String = String.Empty
        Dim blnDBNames As Boolean = False

        Try
            strSQLObjQuery = "Select count(*) from sys.databases where name= @name"

            If OpenSQLConnection(sqlCnn, SQLDBName) Then
                SQLCmd = New SqlCommand(strSQLObjQuery, sqlCnn)
                ' If() turns a Nothing name into an empty string, so the parameter always has a
                ' value.
                SQLCmd.Parameters.AddWithValue("@name", If(SQLDBName, String.Empty))
                ' SQLCmd is typed Object, so ExecuteScalar is bound late and its count is
                ' converted to Integer implicitly.
                intCount = SQLCmd.ExecuteScalar()
                If intCount > 0 Then
                    blnDBNames = True
                Else
                    blnDBNames = False
                End If

            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanSQLExistence", ex.Message)
            CloseSQLConnection(sqlCnn, False)
        Finally
            CloseSQLConnection(sqlCnn, False)
            sqlCnn = Nothing
            SQLCmd = Nothing
            sqlCnn = Nothing
        End Try
        Return blnDBNames
    End Function

    ''' <summary>
    ''' Cleans the tasks listed in the SQL Server task table, then drops each of the two per-machine
    ''' databases that exists. Each database name is the base name plus "-" and the computer name.
    ''' Any exception is logged and ends the method.
    ''' </summary>
    Sub CleanSQlRelatedDetails()
        Dim strArrayName() As String
        Dim strDB As String

        Try

            ' To drop all the sql databases of the application
            CleanScheduledTasksSQL()
            ' The task cleanup above comes first because it reads its task list from the first of
            ' these databases, which is dropped below.
            strArrayName = New String() {"NTFSSecurityAuditor", "NTFSSecurityAuditortmpSchduleInfo"}

            For Each strDB In strArrayName
                ' DoesDatabaseExist connects to master and compares names without regard to case.
                If (DoesDatabaseExist(strDB & "-" & My.Computer.Name)) Then
                    DeleteDataBase(strDB & "-" & My.Computer.Name)
                End If

            Next
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanSQLDetails", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' WithEvents field pointing at this same instance, so the Handles clause below receives the
    ''' view's own ProcessStatusUpdate events.
    ''' </summary>
    Private WithEvents updatableObject As IProcessStatusUpdatable = Me
    ''' <summary>
    ''' Raised on the calling thread, which during cleanup is the worker thread; the handler below
    ''' moves the UI work onto the form's thread.
    ''' </summary>
    Public Sub OnProcessStatusUpdate(ByVal statusText As String) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
        RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusUpdateEventArgs(statusText))
    End Sub

    ''' <summary>
    ''' Raises the ProcessStatusUpdate event with the specified
    ''' status text and percentage of completion.
    ''' </summary>
    ''' <param name="statusText">Status text.</param>
    ''' <param name="percentageCompleted">Percentage completed.</param>
    Public Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
        RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusUpdateEventArgs(statusText, percentageCompleted))
    End Sub

    ''' <summary>
    ''' Event raised by an updatable object during the course of 
    ''' a lengthy operation, to report its progress.
    ''' </summary>
    ''' <remarks>The listener of this event must handle the event
    ''' quickly, otherwise it will cause the updatable object to 
    ''' hang or experience significant delay.</remarks>
    Public Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs) Implements IProcessStatusUpdatable.ProcessStatusUpdate

    ''' <summary>
    ''' Handles the progress updates of the updatable object, and
    ''' updates the UI accordingly.
    ''' </summary>
    ''' <param name="sender">Originator of the event.</param>
    ''' <param name="e">Arguments of the event.</param>
    Private Sub updatableObject_ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs) Handles updatableObject.ProcessStatusUpdate
        ' On the worker thread, Invoke runs this same method on the UI thread and blocks the
        ' worker until the label and bar are updated. The Return keeps the worker-thread call from
        ' touching controls.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(Sub() updatableObject_ProcessStatusUpdate(sender, e)))
            Return
        End If
        Me.CleanupProcessLabel.Text = e.StatusText
        Me.CleanupProcessLabel.Refresh()
        ' ProgressBar.Value throws ArgumentOutOfRangeException if the percentage lies outside the
        ' bar's Minimum to Maximum range.
        Me.CleanupProgress.Value = e.PercentageCompleted
    End Sub

    Private Function GetDatabaseDetails() As Boolean

        Dim objOLECon As OleDbConnection = Nothing
        Dim daResultAdapter As OleDbDataAdapter = Nothing
        Dim dsResultSet As DataSet = Nothing
        Dim strConfigFolder As String = mGlob.RetrieveDataFromConfiguration


        OpenOLEDBConnection(objOLECon, strConfigFolder)

        daResultAdapter = New OleDbDataAdapter("Select * From tblScheduleMain", objOLECon)
        dsResultSet = New DataSet
        daResultAdapter.Fill(dsResultSet, "ResultTable")
        If dsResultSet.Tables("ResultTable").Rows.Count > 0 Then
            Dim dtbResultTable As DataTable
            dtbResultTable = dsResultSet.Tables("ResultTable")
        End If
    End Function

    ''' <summary>
    ''' Builds a Jet 4.0 OLE DB connection on the given file and opens it. Any failure returns False
    ''' without logging, and dbConnection keeps the unopened object if it was created.
    ''' </summary>
    Function OpenOLEDBConnection(ByRef dbConnection As OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
        Dim Ret As Boolean = False
        Try

            dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            Ret = True


        Catch exp As Exception
            Ret = False
        End Try

        Return Ret
    End Function
    ''' <summary>
    ''' Checks that the settings XML exists under the common user data path and reads its first
    ''' database profile. It stores the back-end type, server, user and auth mode in
    ''' ADConnectionManager, plus the profile password for SQL authentication. Returns False when
    ''' the file is missing or reading throws.
    ''' </summary>
    Function GetDatabaseInfo() As Boolean

        Dim strDBFilePath As String = String.Empty
        strDBFilePath = System.IO.Path.Combine(mGlob.CommonUserDataPath, "Settings")
        strDBFilePath = System.IO.Path.Combine(strDBFilePath, "SQLServerDetails.xml")

        Dim blnDBRetVal As Boolean = False

        Try
            ' Dir returns an empty string when no file matches, so a length of 0 means the
            ' settings file is missing.
            If Len(Dir(strDBFilePath)) = 0 Then
                ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "FindDatabase", "Error", "Could not find the Schedule database information(XML).")
                Return False
            End If
            Dim StrDBName As String
            Dim blnIsWindows As Boolean = False

            ' Server and user names are ADConnectionManager properties passed ByRef, so VB copies
            ' FindDatabase's values back into them when it returns.
            StrDBName = FindDatabase(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), blnIsWindows, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName)

            ' "MDB" selects Access; any other value, including the empty string returned when
            ' nothing is found, selects SQL Server.
            Select Case StrDBName
                Case "MDB" : ADConnectionManager.BackEndDatabase = Pelvera.Office.Common.DataStorage.MSAccess
                Case Else : ADConnectionManager.BackEndDatabase = Pelvera.Office.Common.DataStorage.MSSQLServer
            End Select

            ' Set before the auth mode is stored. If the password lookup below throws, the Catch
            ' only logs it and the method still returns True.
            blnDBRetVal = True
            ' Windows authentication is the integrated Windows login, SQL authentication the SQL login
            ' with the user name and password; OpenSQLConnection builds its string on exactly these two.
            If blnIsWindows Then
                ADConnectionManager.CurrentAuthMode = DatabaseAccess.AuthenticationType.WindowsAuthentication
            Else
                ADConnectionManager.CurrentAuthMode = DatabaseAccess.AuthenticationType.SQLAuthentication
                ' The SQL user name doubles as the profile name whose stored password is looked
                ' up.
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
            End If


        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "GetDatabaseInfo", "Error in finding GetDatabaseInfo", ex.Message)
        End Try
        Return blnDBRetVal
    End Function
    ''' <summary>
    ''' Loads the XML into a DataSet, filters the "Database Details" table to rows with a non-empty
    ''' DATABASE column, and copies the first match into the ByRef arguments. Returns an empty
    ''' string and leaves the arguments unchanged when the file is missing, has no tables, or has no
    ''' matching row.
    ''' </summary>
    Function FindDatabase(ByVal FilePath As String, ByRef blnIsWindows As Boolean, ByRef strSQLServerName As String, ByRef strSQlServerUserName As String) As String
        Dim retValue As String = String.Empty
        Dim DSXml As DataSet = New DataSet("DATABASEPROFILE")
        Dim tmpROWS() As DataRow
        Try
            If System.IO.File.Exists(FilePath) Then

                DSXml.ReadXml(FilePath)
                If DSXml.Tables.Count > 0 Then
                    tmpROWS = DSXml.Tables("Database Details").Select("[DATABASE]<>" & Pelvera.Office.Application.Text.StringFormat.Quotes(""))
                    Dim row As DataRow
                    For Each row In tmpROWS
                        retValue = row("DATABASE").ToString()
                        ' Iswindows text such as "True" or "False" is converted to Boolean
                        ' implicitly. Any other text throws and is logged, yet retValue already
                        ' holds the DATABASE value read on the line above.
                        blnIsWindows = row("Iswindows").ToString()
                        strSQLServerName = row("SQLServerName").ToString()
                        strSQlServerUserName = row("SQLServerUserName").ToString()
                        ' Only the first matching row is used.
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "FindDatabase", "Error in finding database file", ex.Message)
        Finally
            DSXml = Nothing
        End Try
        Return retValue
    End Function
    ''' <summary>
    ''' Connects to Master unless a database is named. An auth mode other than Windows or SQL
    ''' authentication leaves the connection string empty, so Open throws and the result is False.
    ''' </summary>
    Function OpenSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean
        Dim Ret As Boolean = False
        Dim StrSQLServerConn As String = String.Empty

        Try
            If ADConnectionManager.CurrentAuthMode = DatabaseAccess.AuthenticationType.SQLAuthentication Then
                ' e.g. server SRV, database Master and user u give "Data Source=SRV;Initial
                ' Catalog=Master;User ID=u;Password=" followed by the stored password.
                StrSQLServerConn = "Data Source=" & ADConnectionManager.SQLServerName & _
                ";Initial Catalog=" & strDatabaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
            ElseIf ADConnectionManager.CurrentAuthMode = DatabaseAccess.AuthenticationType.WindowsAuthentication Then
                StrSQLServerConn = "Data Source=" & ADConnectionManager.SQLServerName & _
                ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
            End If

            objConnectionObject = New SqlConnection(StrSQLServerConn)
            objConnectionObject.Open()
            Ret = True

        Catch ex As Exception
            ' Err.Description holds the message of the exception caught here.
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "OpenSQLConnection", "Error", Err.Description)
            Ret = False
        Finally

        End Try
        Return Ret

    End Function

    ''' <summary>
    ''' Closes the connection only when it is Open and returns True only in that case. SetNothing
    ''' clears the caller's variable through ByRef; every call in this class passes False.
    ''' </summary>
    Function CloseSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean
        Dim Ret As Boolean = False
        Try
            If Not objConnectionObject Is Nothing AndAlso objConnectionObject.State = ConnectionState.Open Then
                objConnectionObject.Close()
                Ret = True
            End If
        Catch exp As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CloseSQLConnection", "Error", Err.Description)
            Ret = False
        Finally
            If SetNothing Then objConnectionObject = Nothing
        End Try

        Return Ret

    End Function

    ''' <summary>
    ''' Opens a late-bound connection through DatabaseHelper and, for each base name, queries
    ''' sys.databases for that exact name. For every row found, it drops the database named with "-"
    ''' and the computer name appended. Exceptions are swallowed.
    ''' </summary>
    Function DropTaskSQLDatabase(ByVal strDatabase As String) As Boolean
        Dim sqlCn As Object = Nothing
        Dim SqlRst As Object = Nothing
        Dim strSq As String = String.Empty
        Dim strArr As String
        Try

            If (DatabaseAccess.DatabaseHelper.OpenDBConnectionEx(sqlCn, strDatabase)) Then
                Dim Task = New String() {"NTFSSecurityAuditor", "NTFSSecurityAuditortmpSchduleInfo"}
                For Each strArr In Task
                    strSq = "Select * from sys.databases where name= '" & strArr & "'"
                    If DatabaseAccess.DatabaseHelper.OpenRecordsetEx(sqlCn, SqlRst, strSq) Then
                        While Not SqlRst.Eof
                            Dim Str As String = "Use Master Drop database [" & SqlRst("name").Value & "-" & My.Computer.Name & "]"
                            sqlCn.Execute(Str)
                            SqlRst.MoveNext()
                        End While
                    End If
                    DatabaseAccess.DatabaseHelper.CloseRecordsetEx(SqlRst)
                Next
            End If
            DatabaseAccess.DatabaseHelper.CloseDBConnectionEx(sqlCn)
        Catch exp As Exception

        End Try
    End Function
    ''' <summary>
    ''' Cleans the SQL Server task table, connects to master, and drops each per-machine database
    ''' that CheckSQLExistence reports. Its first base name differs from the list in
    ''' CleanSQlRelatedDetails.
    ''' </summary>
    Sub CleanSQlRelatedDetailsTest()
        Dim sqlCn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim sqlCom As SqlClient.SqlCommand
        Dim sstr As String
        Dim strArr As String
        Dim strDBName As String
        Try
            CleanScheduledTasksSQL()
            If OpenSQLConnection(sqlCn) Then
                strDBName = String.Empty
                Dim Task = New String() {"NTFSAUDITOR", "NTFSSecurityAuditortmpSchduleInfo"}

                For Each strArr In Task
                    If CheckSQLExistence(strArr & "-" & My.Computer.Name) = True Then
                        ' The command switches to master before the drop, since SQL Server will
                        ' not drop the database a session is currently using.
                        sstr = "Use Master Drop database [" & strArr & "-" & My.Computer.Name & "]"
                        sqlCom = New SqlClient.SqlCommand(sstr, sqlCn)
                        sqlCom.ExecuteNonQuery()
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanSQLDetails", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Disposes any connection passed in before replacing it, so the caller's old object must not
    ''' be reused. Returns False without an exception when no server name is set or the auth mode is
    ''' neither Windows nor SQL authentication.
    ''' </summary>
    Public Shared Function NewOpenSQLConnection(ByVal databaseName As String, ByRef SQLCn As SqlConnection, Optional ByVal callingFunction As String = "") As Boolean
        Dim blnRetValue As Boolean = False
        If Not (SQLCn Is Nothing) Then
            SQLCn.Dispose()
        End If

        Try
            ' An empty server name leaves the result False without any connection attempt.
            If Not String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Then

                If ADConnectionManager.CurrentAuthMode = DatabaseAccess.AuthenticationType.SQLAuthentication Then
                    ' MultipleActiveResultSets lets several commands have open readers on this one
                    ' connection at the same time.
                    SQLCn = New SqlConnection("Data Source=" & _
                        ADConnectionManager.SQLServerName & _
                    ";Initial catalog=" & _
                    databaseName & _
                    ";MultipleActiveResultSets= TRUE;uid=" & _
                    ADConnectionManager.SQLServerUserName & _
                   ";pwd=" & ADConnectionManager.SQLServerUserPassword)
                    SQLCn.Open()
                    blnRetValue = True
                ElseIf ADConnectionManager.CurrentAuthMode = DatabaseAccess.AuthenticationType.WindowsAuthentication Then
                    SQLCn = New SqlConnection("Data Source=" & _
                 ADConnectionManager.SQLServerName & _
                 ";Initial catalog=" & _
                 databaseName & _
                 ";MultipleActiveResultSets= TRUE;Integrated Security=True")
                    SQLCn.Open()
                    blnRetValue = True
                End If
            End If
        Catch
            blnRetValue = False

        Finally
            ' Assigning to the function name in Finally sets the value returned, including on the
            ' exception path.
            NewOpenSQLConnection = blnRetValue
        End Try
    End Function

    ''' <summary>
    ''' Closes, disposes and clears the caller's variable only when the connection is Open. A closed
    ''' connection is left undisposed and the variable keeps its reference.
    ''' </summary>
    Public Shared Sub NewCloseSQLCOnnection(ByRef objSQLcon As SqlConnection)
        If Not objSQLcon Is Nothing Then


            If objSQLcon.State = ConnectionState.Open Then
                objSQLcon.Close()
                objSQLcon.Dispose()
                objSQLcon = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Connects to master and looks the name up in sys.databases. Returns True only when a name
    ''' comes back that matches ignoring case; any error leaves the result False without logging.
    ''' </summary>
    Public Shared Function DoesDatabaseExist(ByVal databaseName As String) As Boolean
        Dim SQLCmd As SqlCommand
        Dim blnRetValue As Boolean = False
        Dim sqlCn As SqlConnection = Nothing
        Dim dbNameRetrieved As String = String.Empty
        Try
            If NewOpenSQLConnection("master", sqlCn, "DoesDatabaseExist-OpenCn") Then
                If Not sqlCn Is Nothing Then
                    If sqlCn.State = ConnectionState.Open Then
                        SQLCmd = New SqlCommand("SELECT name from SYS.DATABASES WHERE name=@name", sqlCn)
                        SQLCmd.Parameters.AddWithValue("@name", If(databaseName, String.Empty))
                        ' ExecuteScalar returns Nothing when no row matches, which IsNullOrEmpty
                        ' below treats as "not found".
                        dbNameRetrieved = SQLCmd.ExecuteScalar()
                        SQLCmd.Dispose()
                        If Not String.IsNullOrEmpty(dbNameRetrieved) AndAlso String.Compare(dbNameRetrieved, databaseName, True) = 0 Then
                            blnRetValue = True
                        End If
                    End If
                    NewCloseSQLCOnnection(sqlCn)
                End If

            End If
        Catch ex As Exception
        Finally

        End Try
        Return blnRetValue
    End Function

    ''' <summary>
    ''' Connects with the target database as the Initial Catalog, then switches to master inside
    ''' each command. SINGLE_USER WITH ROLLBACK IMMEDIATE disconnects other sessions and rolls back
    ''' their open transactions. If that step fails it is ignored and the drop is still attempted.
    ''' Returns True only when the drop command ran without error.
    ''' </summary>
    Public Shared Function DeleteDataBase(ByVal databaseName As String) As Boolean
        Dim cmd As New SqlCommand
        Dim blnReturned As Boolean = False
        Dim sqlCn As SqlConnection = Nothing
        Try
            If NewOpenSQLConnection(databaseName, sqlCn) Then
                If Not sqlCn Is Nothing Then
                    If sqlCn.State = ConnectionState.Open Then
                        cmd.Connection = sqlCn
                        Try
                            ' Replace doubles each closing bracket, so a name like a]b becomes
                            ' [a]]b], a valid bracketed identifier.
                            cmd.CommandText = "USE master ALTER DATABASE [" & Replace(databaseName, "]", "]]") & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE"
                            cmd.ExecuteNonQuery()
                        Catch exp As Exception
                        End Try
                        cmd.CommandText = "Use master Drop Database [" & Replace(databaseName, "]", "]]") & "]"
                        cmd.ExecuteNonQuery()
                        blnReturned = True
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            cmd = Nothing
            ' The connection is closed from Finally, so it is released even when the drop throws.
            NewCloseSQLCOnnection(sqlCn)
        End Try
        Return blnReturned
    End Function


End Class
End Namespace
