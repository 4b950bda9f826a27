' Tests of 001's Power Export and Scheduled Tasks, driving the forms as a user would: a Standard
' Reports export saved as a task, listed in Scheduled Tasks and deleted; the wizard's own checks.
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSAuditorCommon
Imports ReportScheduling

Public Class PowerExportTests
    Implements IDisposable
    ''' <summary>
    ''' Shared, so every test instance and each wizard the tests open read the same task scheduler
    ''' file. The GUID keeps one run's tasks apart from any other run in the same temp folder.
    ''' </summary>
    Private Shared ReadOnly tasksFile As String = Path.Combine(Path.GetTempPath(), "p001c-tasks-" & Guid.NewGuid().ToString("N") & ".xml")
    ''' <summary>
    ''' Field initializers run before the body of New, so this holds the variable as it stood before
    ''' New points it at tasksFile. Dispose writes it back.
    ''' </summary>
    Private ReadOnly previousTasksFile As String = Environment.GetEnvironmentVariable("SECURITY_TASKS_FILE")
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own name. The name has six
    ''' hex characters after a space, so it always holds a space.
    ''' </summary>
    Private ReadOnly taskName As String = "p001c " & Guid.NewGuid().ToString("N").Substring(0, 6)
    ''' <summary>
    ''' Filled by the answer timer with the text of each message box it answers. AnswerMessageBoxes
    ''' clears it, so a test's asserts only see boxes raised after that call.
    ''' </summary>
    Private Shared ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' Guards the one-time program start. The constructor runs once per test, but the startup below
    ''' must run only once per class run.
    ''' </summary>
    Private Shared started As Boolean

    ''' <summary>
    ''' Every instance points the task file variable at tasksFile. This has to happen before the
    ''' early return, because each Dispose puts the earlier value back.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("SECURITY_TASKS_FILE", tasksFile)
        If started Then Return
        started = True
        ' An application-data folder already set outside the tests is kept. Otherwise a fresh temp
        ' folder isolates this run's stores.
        If Environment.GetEnvironmentVariable("SECURITY_COMMON_APPDATA") Is Nothing Then
            Environment.SetEnvironmentVariable("SECURITY_COMMON_APPDATA", Path.Combine(Path.GetTempPath(), "p001c-" & Guid.NewGuid().ToString("N")))
        End If
        ' The program's own start (MyApplication_Startup), without the splash, once for the class.
        Directory.CreateDirectory(mGlob.CurrentPath("Export", True))
        ' Created before the settings path is used, since the database settings file is written
        ' inside it.
        Directory.CreateDirectory(mGlob.CurrentPath("Settings", True))
        Dim settings As String = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
        ' Only a missing settings file is created, as an MDB back end. A settings file left by an
        ' earlier run is reused as it is.
        If Not File.Exists(settings) Then DatabaseHelper.CheckandCreateDatabaseSettings(settings, "MDB", False, "", "", ADConnectionManager.EnumerationMode)
        ' The MDB back end is the class default. The SQL Server test switches away from it and
        ' sets it back in its Finally.
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
        ' An assert in the constructor fails every test of the class when the required DLLs are
        ' absent, before any form is opened.
        Assert.True(StartupHelpers.CheckRequiredDlls())
        StartupHelpers.CheckMDAC()
        StartupHelpers.Initialize()
    End Sub

    ''' <summary>The forms left open closed (Yes to their question); other tests' message boxes are theirs again, their task scheduler file too.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Any question a closing form asks is answered Yes. Creating the timer here if needed also
        ' means answerTimer is never Nothing when it is disposed below.
        AnswerMessageBoxes("Yes")
        ' ToArray takes a snapshot, because closing a form removes it from Application.OpenForms
        ' while the loop runs.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If TypeOf f Is PowerExportForm OrElse TypeOf f Is ArchiveExportForm OrElse TypeOf f Is ScheduleForm Then f.Close()
        Next
        ' Nulling the field lets the next test's AnswerMessageBoxes build a fresh timer, since it
        ' only creates one when the field is Nothing.
        answerTimer.Dispose()
        answerTimer = Nothing
        Environment.SetEnvironmentVariable("SECURITY_TASKS_FILE", previousTasksFile)
    End Sub

    ''' <summary>
    ''' Controls.Find searches all descendants by control Name. Index 0 throws when nothing matches,
    ''' and CType throws when the control is of another type. With duplicate names the first match
    ''' wins.
    ''' </summary>
    Friend Shared Function Find(Of T As Control)(ByVal owner As Control, ByVal name As String) As T
        Return CType(owner.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>A click on a tree node (raises NodeMouseClick as the mouse does).</summary>
    Friend Shared Sub ClickNode(ByVal node As TreeNode, Optional ByVal tick As Boolean = True)
        ' The tick is set before the click is raised, so the form's NodeMouseClick handler already
        ' sees the node checked. Setting Checked also raises the tree's own check events.
        If tick Then node.Checked = True
        ' OnNodeMouseClick is protected, so it is reached by reflection on the node's own
        ' TreeView. The arguments are a single left click at 0,0.
        GetType(TreeView).GetMethod("OnNodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(node.TreeView, {New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
    End Sub

    ''' <summary>Activated, which bare Xvfb (no window manager) never raises.</summary>
    Private Shared Sub Activate(ByVal f As Form)
        ' OnActivated is protected. Calling it runs whatever the form does on activation, which
        ' tests need before reading or driving such forms.
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread whenever messages are pumped. A modal message
    ''' box runs its own message loop, so the timer fires while the box blocks the test's call.
    ''' </summary>
    Private Shared answerTimer As Timer
    ''' <summary>
    ''' Read on every tick, so a later AnswerMessageBoxes call changes the button without creating a
    ''' new timer.
    ''' </summary>
    Private Shared answer As String

    ''' <summary>From now on answers every message box with the button of that text (or closes it), noting its text.</summary>
    Private Shared Sub AnswerMessageBoxes(ByVal button As String)
        answer = button
        messages.Clear()
        ' Only one answer timer exists at a time. Later calls just change the answer and clear the
        ' noted messages.
        If answerTimer IsNot Nothing Then Return
        answerTimer = New Timer With {.Interval = 100}
        AddHandler answerTimer.Tick, Sub()
                                         For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                             ' Message boxes are recognised by the name of their
                                             ' form type, and only visible ones count. Hidden
                                             ' forms and other dialogs are left to the WhenShown
                                             ' watchers.
                                             If f.Visible AndAlso f.GetType().Name = "MessageBoxForm" Then
                                                 ' The box's text is read from a non-public field
                                                 ' when that field exists. Otherwise the window
                                                 ' caption is noted instead.
                                                 Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                 messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                                                 ' Mnemonic ampersands are stripped before comparing,
                                                 ' so a button captioned "&Yes" matches the answer
                                                 ' "Yes".
                                                 Dim b = f.Controls.OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "") = answer)
                                                 ' With no button of that text, the box is closed
                                                 ' anyway. The modal call that showed it then
                                                 ' returns, and the test goes on to its asserts.
                                                 If b IsNot Nothing Then b.PerformClick() Else f.Close()
                                             End If
                                         Next
                                     End Sub
        answerTimer.Start()
    End Sub

    ''' <summary>The hosts dialog (EnterpriseForm), when it shows: CORP expanded, FS01 chosen, OK.</summary>
    Friend Shared Sub ChooseFS01WhenHostsDialogShows()
        WhenShown("frmEnterprise", Sub(f)
                                       Activate(f)
                                       ' First throws if CORP is not a top-level node. That
                                       ' happens inside the timer tick, not in the test's own
                                       ' call.
                                       Dim corp = Find(Of TreeView)(f, "tvwEnterprise").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
                                       ' The domain is expanded first so its computer nodes exist
                                       ' to be searched. CORP itself is never ticked here.
                                       corp.Expand()
                                       ClickNode(corp.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "FS01"))
                                       Find(Of Button)(f, "cmdOK").PerformClick()
                                       ' If OK was refused, the dialog would stay open and block
                                       ' the wizard's click. Closing it lets that click return so
                                       ' the test's asserts decide the outcome.
                                       If f.Visible Then f.Close()
                                   End Sub)
    End Sub

    ''' <summary>Acts on the form of that Name (or of one of the names "a|b") once it is shown (a modal dialog the program opens).</summary>
    Private Shared Function WhenShown(ByVal name As String, ByVal action As Action(Of Form)) As Timer
        ' Each call gets its own timer, so several watchers can wait for different dialogs at
        ' once, including a watcher armed inside another's action.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' The name is split on "|" and matched against each form's
                                   ' Name, not its caption. For example,
                                   ' "frmArchiveExport|frmPowerExport" matches whichever of the
                                   ' two wizards shows first.
                                   Dim f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o.Visible AndAlso name.Split("|"c).Contains(o.Name))
                                   ' Until a matching form is visible, each tick just returns and
                                   ' the timer keeps polling.
                                   If f Is Nothing Then Return
                                   ' The timer stops before the action runs. The action usually
                                   ' clicks buttons that open modal loops, and those loops would
                                   ' keep firing this tick and run the action again.
                                   timer.Stop()
                                   action(f)
                               End Sub
        timer.Start()
        ' The timer is returned so a caller can dispose a watcher whose dialog may never appear.
        Return timer
    End Function

    ''' <summary>Power Export > Standard Reports (with a category: Built-in Reports > that category), as MainForm opens it.</summary>
    Friend Shared Function OpenPowerExport(Optional ByVal category As PowerExportForm.ReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown, Optional ByVal builtinName As String = Nothing) As PowerExportForm
        ' The task settings are built the way the main form builds them before opening the wizard,
        ' in create mode.
        Dim task As New ScheduledTask()
        task.Mode = "Create"
        ' With no category the task is Standard; any category makes it Built-in. For example,
        ' OpenPowerExport() gives Standard, and OpenPowerExport(PERMISSIONS_REPORTS) gives
        ' Built-in.
        task.TaskType = If(category = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown, mGlob.TaskTypeEnum.TaskTypeStandard, mGlob.TaskTypeEnum.TaskTypeBuiltin)
        task.ScheduledReportCategory = category
        ' The task's data is moved to the Temp store before the wizard exists. The wizard then
        ' opens on that prepared state.
        DatabaseHelper.MoveDataForTaskEx("Temp", task)
        Dim wizard As New PowerExportForm
        ' Both values are set before Show, which raises Load, so they are in place when the form
        ' first reads them.
        wizard.SelectedBuiltinReportName = builtinName
        wizard.gTaskSettings = task
        wizard.Show()
        Return wizard
    End Function

    ''' <summary>Steps 1-2: one domain report ticked, the domain CORP added for it.</summary>
    Private Shared Sub PickReportAndDomain(ByVal wizard As Form)
        ' Nodes.Find matches node keys (Name), searching the whole tree. Index 0 throws if the
        ' report key is missing.
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Domains-Shares", True)(0))
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        ' The watcher is armed before the click that opens the hosts dialog. That click blocks in
        ' the modal dialog until it closes, so arming it afterwards would come too late.
        WhenShown("frmEnterprise", Sub(f)
                                       Activate(f)
                                       ClickNode(Find(Of TreeView)(f, "tvwEnterprise").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP"))
                                       Find(Of Button)(f, "cmdOK").PerformClick()
                                       If f.Visible Then f.Close() ' refused: the wizard's own check then fails the test
                                   End Sub)
        ' Returns only after the hosts dialog has closed, so the domain is on the wizard's list
        ' when this method ends.
        Find(Of Button)(wizard, "cmdDomainList0").PerformClick()
    End Sub

    ''' <summary>
    ''' The Scheduled Tasks form is opened fresh, its grid's first column is read as the task names,
    ''' and the form is closed again.
    ''' </summary>
    Private Function ListedTasks() As List(Of String)
        Dim schedule As New ScheduleForm
        schedule.Show()
        ' Activated is raised by hand before the grid is read, because a bare display never raises
        ' it itself.
        Activate(schedule)
        Dim grid = Find(Of DataGridView)(schedule, "flxSchDetails")
        ListedTasks = grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToList()
        schedule.Close()
    End Function

    ''' <summary>Steps 3-4: export ticked, the task's name and run-as account (its password in frmPassword).</summary>
    Friend Shared Sub FillDeliveryAndSchedule(ByVal wizard As PowerExportForm, ByVal name As String, Optional ByVal schedule As Action = Nothing, Optional ByVal print As Boolean = False)
        ' From step 2 this goes to the delivery page (export ticked, print as asked), then the
        ' schedule page (name, account, schedule), then the Next that leads on from there.
        Dim nextButton = Find(Of Button)(wizard, "cmdNext")
        nextButton.PerformClick()
        Find(Of CheckBox)(wizard, "ChkExport").Checked = True
        ' Set explicitly even when False, so a print tick left by the form's defaults does not
        ' carry into a task that should only export.
        wizard.ChkPrint.Checked = print
        nextButton.PerformClick()
        Find(Of TextBox)(wizard, "TxtTaskName").Text = name
        Find(Of TextBox)(wizard, "txtRunas").Text = "CORP\alice"
        ' Armed ahead of whichever later click opens the password dialog. The returned timer is
        ' not kept, so if no dialog shows it keeps polling.
        AnswerPassword()
        ' The caller's schedule changes run while the schedule page is showing, before the Next
        ' that saves or summarises them.
        If schedule IsNot Nothing Then schedule()
        nextButton.PerformClick()
    End Sub

    ''' <summary>The run-as password dialog (frmPassword), when it shows: the password typed twice, OK.</summary>
    Private Shared Function AnswerPassword() As Timer
        ' Returned so a caller can stop this watcher with Using when the dialog may not be shown
        ' at all.
        Return WhenShown("frmPassword", Sub(f)
                                            CType(f, frmPassword).txtPassword.Text = "secret"
                                            CType(f, frmPassword).txtConfirm.Text = "secret"
                                            CType(f, frmPassword).cmdOK.PerformClick()
                                        End Sub)
    End Function

    <Fact>
    Public Sub PowerExport_SavedAsTask_IsListedInScheduledTasks_EditedAndDeleted()
        AnswerMessageBoxes("Yes")
        Dim wizard = OpenPowerExport()
        PickReportAndDomain(wizard)
        FillDeliveryAndSchedule(wizard, taskName)
        Dim nextButton = Find(Of Button)(wizard, "cmdNext")
        ' "&Finish" on the Next button shows the wizard reached its last page after the four
        ' steps.
        Assert.Equal("&Finish", nextButton.Text)
        nextButton.PerformClick()
        ' The success box was answered Yes by the answer timer, which noted its text.
        Assert.Contains("Task created successfully.", messages)
        Assert.Contains(taskName, ListedTasks())
        ' The scheduler is reached late-bound by ProgID. The calls on it below are resolved at run
        ' time, which needs Option Strict off.
        Dim scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        ' Checks the run-as account typed on the schedule page was passed to the scheduler job of
        ' that name.
        Assert.Equal("CORP\alice", scheduler.Job(taskName).Account)

        ' Scheduled Tasks: the task's node selected, Edit Task: the wizard opens on the task; Finish.
        Dim schedule As New ScheduleForm
        schedule.Show()
        Activate(schedule)
        Dim tree = Find(Of TreeView)(schedule, "tvwEnterprise")
        ' tick:=False selects the task's node without checking it, as a plain click on a task
        ' would.
        ClickNode(tree.Nodes.Find(taskName, True)(0), tick:=False)
        Dim edited As Boolean
        ' Edit Task opens the wizard modally, so this watcher does the editing. It presses Next up
        ' to six times until the button reads Finish, then clicks once more to finish.
        WhenShown("frmPowerExport", Sub(f)
                                        Assert.Equal(taskName, Find(Of TextBox)(f, "TxtTaskName").Text)
                                        Dim n = Find(Of Button)(f, "cmdNext")
                                        For i = 1 To 6
                                            If n.Text <> "&Finish" Then n.PerformClick()
                                        Next
                                        n.PerformClick()
                                        edited = True
                                    End Sub)
        ' Returns only after the edit wizard has closed, so edited and the update message are both
        ' set by the asserts below.
        Find(Of Button)(schedule, "cmdEditServ").PerformClick()
        Assert.True(edited)
        Assert.Contains(Quotes(taskName) & " has been updated.", messages)

        ' Delete Task, Yes.
        Find(Of Button)(schedule, "cmdDelServ").PerformClick()
        ' Closed only after Delete was answered Yes by the answer timer. ListedTasks then opens a
        ' fresh form to check the list.
        schedule.Close()
        Assert.DoesNotContain(taskName, ListedTasks())
        ' The task must be gone from the scheduler's file as well as from the grid.
        Assert.False(scheduler.TaskExists(taskName))
    End Sub

    ''' <summary>Monthly on the second Friday of some months, repeating and stopped at the end (frmMonths, frmAdvanced): saved and read back as an edit reads it.</summary>
    <Fact>
    Public Sub Schedule_MonthlyWeekDayMonthsAndAdvancedOptions_ComeBackWhenTheTaskIsEdited()
        AnswerMessageBoxes("Yes")
        Dim wizard = OpenPowerExport()
        PickReportAndDomain(wizard)
        FillDeliveryAndSchedule(wizard, taskName, Sub()
                                                      ' Index 2 is the third schedule entry. The asserts
                                                      ' below expect it to be saved as schedule type 3.
                                                      wizard.cboScheduleTask.SelectedIndex = 2
                                                      wizard.OptThe.Checked = True
                                                      ' Combo indexes are stored as they are: week index 1
                                                      ' and day index 4 come back as 1 and 4.
                                                      wizard.cboWeek.SelectedIndex = 1
                                                      wizard.cboday.SelectedIndex = 4
                                                      ' The months dialog is modal, so its watcher is
                                                      ' armed before cmdMonths is clicked.
                                                      WhenShown("frmMonths", Sub(f)
                                                                                 ' Only item 1 is unticked. The asserts then expect
                                                                                 ' FEBRUARY to be missing and MARCH to be kept among
                                                                                 ' the saved months.
                                                                                 CType(f, frmMonths).lstMonths.SetItemChecked(1, False)
                                                                                 CType(f, frmMonths).cmdOK.PerformClick()
                                                                             End Sub)
                                                      wizard.cmdMonths.PerformClick()
                                                      WhenShown("frmAdvanced", Sub(f)
                                                                                   CType(f, frmAdvanced).chkRepeat.Checked = True
                                                                                   ' Both repeat and stop-at-end are ticked. The
                                                                                   ' read-back expects the repeat flag and a repeat
                                                                                   ' flag value of 1.
                                                                                   CType(f, frmAdvanced).chkStopTask.Checked = True
                                                                                   CType(f, frmAdvanced).cmdOK.PerformClick()
                                                                               End Sub)
                                                      wizard.cmdAdvanced.PerformClick()
                                                  End Sub)
        ' FillDeliveryAndSchedule already reached the summary, so this click is Finish.
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        Assert.Contains("Task created successfully.", messages)
        Dim saved As New ScheduledTaskSettings
        ' ReadTaskDetails fills the settings the way an edit reads them. It returns False if no
        ' task of that name is found.
        Assert.True(PowerExportForm.ReadTaskDetails(taskName, saved))
        Assert.Equal(3, saved.m_lScheduleType)
        Assert.Equal(1, saved.m_lRunWeek)  ' Second
        Assert.Equal(4, saved.m_lWeekDays) ' Friday
        ' The selected months come back as a variant, turned to a string so its month names can be
        ' searched.
        Assert.DoesNotContain("FEBRUARY", CStr(saved.m_varMonthsSel))
        Assert.Contains("MARCH", CStr(saved.m_varMonthsSel))
        Assert.True(saved.m_blnRepeat)
        Assert.Equal(1, saved.m_lRepeatFlag)
    End Sub

    ''' <summary>Six steps (a domain and a server report), the schedule given advanced options, Back from the Summary and on again: the task keeps them.</summary>
    <Fact>
    Public Sub SixStepPowerExport_BackFromTheSummary_KeepsTheScheduleOptions()
        AnswerMessageBoxes("Yes")
        Dim wizard = OpenPowerExport()
        ' A server report is ticked first. PickReportAndDomain then adds a domain report, which
        ' gives the wizard six steps instead of five.
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Shares and Resources-Shares", True)(0))
        PickReportAndDomain(wizard)
        ' Moves from the domain page to the server page. FS01 is then chosen for the server report
        ' through the hosts dialog.
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        ChooseFS01WhenHostsDialogShows()
        Find(Of Button)(wizard, "cmdDomainList1").PerformClick()
        FillDeliveryAndSchedule(wizard, taskName, Sub()
                                                      WhenShown("frmAdvanced", Sub(f)
                                                                                   CType(f, frmAdvanced).chkRepeat.Checked = True
                                                                                   CType(f, frmAdvanced).cmdOK.PerformClick()
                                                                               End Sub)
                                                      wizard.cmdAdvanced.PerformClick()
                                                  End Sub)
        ' Back from the summary to the schedule page. The advanced repeat option must survive this
        ' round trip.
        Find(Of Button)(wizard, "cmdBack").PerformClick()
        Using again = AnswerPassword() ' asked again only if the schedule was dropped
            ' The first Next returns to the summary, and the second is Finish.
            Find(Of Button)(wizard, "cmdNext").PerformClick()
            Find(Of Button)(wizard, "cmdNext").PerformClick()
        End Using
        Assert.Contains("Task created successfully.", messages)
        Dim saved As New ScheduledTaskSettings
        Assert.True(PowerExportForm.ReadTaskDetails(taskName, saved))
        Assert.True(saved.m_blnRepeat)
    End Sub

    ''' <summary>Once, on the 15th: an edit in a day-first locale reads the same day back.</summary>
    <Fact>
    Public Sub Schedule_Once_ComesBackOnItsDayInADayFirstLocale()
        AnswerMessageBoxes("Yes")
        Dim wizard = OpenPowerExport()
        PickReportAndDomain(wizard)
        ' The date is in the next year so it is always ahead of today. Day 15 cannot be a month,
        ' so a date written month-first and read day-first would not come back as 15 April.
        Dim day As New Date(Today.Year + 1, 4, 15)
        FillDeliveryAndSchedule(wizard, taskName, Sub()
                                                      ' Index 3 is the run-once entry, whose date comes
                                                      ' from DtpOnce.
                                                      wizard.cboScheduleTask.SelectedIndex = 3
                                                      wizard.DtpOnce.Value = day
                                                  End Sub)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        Assert.Contains("Task created successfully.", messages)
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' CDate parses with the thread's current culture. Reading in en-GB makes day-first parsing
        ' the case under test.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Dim saved As New ScheduledTaskSettings
            Assert.True(PowerExportForm.ReadTaskDetails(taskName, saved))
            Assert.Equal(day, CDate(saved.m_strStartDate))
        Finally
            ' The culture is restored even when an assert fails, so later tests on this thread
            ' parse as before.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>Power Export > Built-in Reports > Shares and Resources: one server of a domain chosen in the hosts dialog.</summary>
    <Fact>
    Public Sub BuiltinPowerExport_ServerChosenInTheHostsDialog_IsListedWithItsDomain()
        ' Built-in wizards are answered OK rather than Yes.
        AnswerMessageBoxes("OK")
        Dim wizard = OpenPowerExport(PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS, "Shares and Resources")
        ' Report16 is ticked by its node key in the built-in Shares and Resources tree.
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Report16", True)(0))
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        WhenShown("frmEnterprise", Sub(f)
                                       Activate(f)
                                       Dim corp = Find(Of TreeView)(f, "tvwEnterprise").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP")
                                       ClickNode(corp) ' its computers are listed, ticked
                                       ' ToList fixes the set of computers before unticking. Each
                                       ' one except FS01 is unchecked first, then clicked, so the
                                       ' dialog's handler sees it unticked.
                                       For Each computer As TreeNode In corp.Nodes.Cast(Of TreeNode)().Where(Function(n) n.Text <> "FS01").ToList()
                                           computer.Checked = False
                                           ClickNode(computer, tick:=False)
                                       Next
                                       Find(Of Button)(f, "cmdOK").PerformClick()
                                       If f.Visible Then f.Close()
                                   End Sub)
        Find(Of Button)(wizard, "cmdDomainList1").PerformClick()
        Dim grid = Find(Of DataGridView)(wizard, "grdServers")
        ' Exactly one row is expected, domain-qualified as CORP\FS01.
        Assert.Equal({"CORP\FS01"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
        ' Disposed without Finish, so nothing is saved as a task.
        wizard.Dispose()
    End Sub

    ''' <summary>Power Export > Built-in Reports > Permissions: a folder report of one typed share saved as a task, with its share.</summary>
    <Fact>
    Public Sub BuiltinPermissionsPowerExport_ShareTyped_IsSavedAsTaskWithItsShare()
        AnswerMessageBoxes("OK")
        Dim wizard = OpenPowerExport(PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS)
        ' tick:=False selects Report211 without ticking it. The permissions wizard works from the
        ' selected report.
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Report211", True)(0), tick:=False)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        ' Permissions wizards have five steps. Step 2 is the folder page filled below.
        Assert.StartsWith("Step 2 of 5", Find(Of Label)(wizard, "lblInfo").Text)
        wizard.txtFolderPath.Text = "\\FS01\Finance"
        wizard.cmdAddFolder.PerformClick()
        FillDeliveryAndSchedule(wizard, taskName)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        Assert.Contains("Task created successfully.", messages)
        Assert.Contains(taskName, ListedTasks())
        ' The folder is stored in the Schedule store's shared-folder list, keyed by the task name.
        Assert.True(mGlob.HasData("Select * from [tblSharedFoldersList] where [TaskName] = " & Quotes(taskName) & " and [Folder Path] = '\\FS01\Finance'", StartupHelpers.GObj_DataHandler.DbName("Schedule")))
    End Sub

    <Fact>
    Public Sub ArchiveExport_SavedAsArchiveTask_IsListedInScheduledTasks()
        AnswerMessageBoxes("Yes")
        ' Archive Manager > Standard reports, as MainForm opens it.
        Dim task As New ScheduledTask()
        ' The task is prepared as for Power Export but handed to the Archive wizard, with no
        ' report category.
        task.Mode = "Create"
        task.TaskType = mGlob.TaskTypeEnum.TaskTypeStandard
        DatabaseHelper.MoveDataForTaskEx("Temp", task)
        Dim wizard As New ArchiveExportForm
        wizard.gTaskSettings = task
        wizard.Show()
        PickReportAndDomain(wizard)
        Dim nextButton = Find(Of Button)(wizard, "cmdNext")
        ' The number of Archive steps is not fixed here. Up to four Next clicks are made, filling
        ' the name, account and password watcher whenever the task-name box is visible.
        For i = 1 To 4
            If Find(Of TextBox)(wizard, "TxtTaskName").Visible Then
                Find(Of TextBox)(wizard, "TxtTaskName").Text = taskName
                Find(Of TextBox)(wizard, "txtRunas").Text = "CORP\alice"
                WhenShown("frmPassword", Sub(f)
                                             CType(f, frmPassword).txtPassword.Text = "secret"
                                             CType(f, frmPassword).txtConfirm.Text = "secret"
                                             CType(f, frmPassword).cmdOK.PerformClick()
                                         End Sub)
            End If
            ' The loop stops before clicking Finish, so the Finish click and its success message
            ' happen outside the loop.
            If nextButton.Text = "&Finish" Then Exit For
            nextButton.PerformClick()
        Next
        Assert.Equal("&Finish", nextButton.Text)
        nextButton.PerformClick()
        Assert.Contains("Task created successfully.", messages)
        Assert.Contains(taskName, ListedTasks())
        ' The archive task's row is read straight from the SQLite file ARKInfo.src in the
        ' configured data folder.
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(mGlob.RetrieveDataFromConfiguration(), "ARKInfo.src"))
            cn.Open()
            Using cmd As New Mono.Data.Sqlite.SqliteCommand("SELECT [Export Format] FROM tblScheduledReports WHERE TaskName = @p", cn)
                cmd.Parameters.AddWithValue("@p", taskName)
                ' The export format "Archive" marks the task as an archive task, which Edit Task
                ' uses to choose its wizard.
                Assert.Equal("Archive", cmd.ExecuteScalar())
            End Using
        End Using

        ' Scheduled Tasks > Edit Task opens an archive task in the Archive wizard.
        Dim schedule As New ScheduleForm
        schedule.Show()
        Activate(schedule)
        ClickNode(Find(Of TreeView)(schedule, "tvwEnterprise").Nodes.Find(taskName, True)(0), tick:=False)
        Dim opened As String = Nothing
        ' Either wizard name is accepted, and the one that opens is recorded and closed. The
        ' assert then shows which wizard Edit Task picked.
        WhenShown("frmArchiveExport|frmPowerExport", Sub(f)
                                                         opened = f.Name
                                                         f.Close()
                                                     End Sub)
        Find(Of Button)(schedule, "cmdEditServ").PerformClick()
        schedule.Close()
        Assert.Equal("frmArchiveExport", opened)
    End Sub

    <Fact>
    Public Sub DomainReport_WithNoDomainChosen_StaysOnItsStep()
        AnswerMessageBoxes("OK")
        Dim wizard = OpenPowerExport()
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Domains-Shares", True)(0))
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        ' The first Next reaches the domain page. The second is refused because no domain was
        ' added, and the answer timer notes the warning.
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        Assert.Contains("Select Domains for each report.", messages)
        ' The wizard must still be on step 2 after the refusal.
        Assert.StartsWith("Step 2 of", Find(Of Label)(wizard, "lblInfo").Text)
        wizard.Dispose()
    End Sub

    <Fact>
    Public Sub TaskName_ThatTheSchedulerHasAlready_IsRefused()
        AnswerMessageBoxes("OK")
        Dim scheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        ' The name is saved in the scheduler's file before the wizard is opened, so the wizard's
        ' duplicate check finds it.
        scheduler.AddTask(taskName)
        scheduler.SaveTask()
        Dim wizard = OpenPowerExport()
        PickReportAndDomain(wizard)
        FillDeliveryAndSchedule(wizard, taskName)
        Assert.Contains("The Task Name that you have specified already exists.", messages)
        ' The refusal keeps the wizard short of its Finish page.
        Assert.NotEqual("&Finish", Find(Of Button)(wizard, "cmdNext").Text)
        wizard.Dispose()
        ' The scheduler task made above is removed, so it does not linger in the shared tasks
        ' file.
        scheduler.DeleteTask(taskName)
    End Sub

    ' p001k: the hosts dialog (EnterpriseForm): a domain's computers on expand, saved servers ticked again, Active Directory mode.
    ''' <summary>Power Export > Standard Reports, server report Shares: CORP expanded (not ticked), FS01 chosen; the dialog reopened.</summary>
    <Fact>
    Public Sub HostsDialog_ExpandedDomain_ListsItsComputers_AndTheChosenServerIsTickedAgain()
        AnswerMessageBoxes("OK")
        Dim wizard = OpenPowerExport()
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Shares and Resources-Shares", True)(0))
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        ' Set inside the watcher's lambda, and read after the blocking dialog click returns.
        Dim reopened As TreeNode = Nothing
        ChooseFS01WhenHostsDialogShows()
        Find(Of Button)(wizard, "cmdDomainList1").PerformClick()
        Assert.Equal({"CORP\FS01"}, Find(Of DataGridView)(wizard, "grdServers").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
        WhenShown("frmEnterprise", Sub(f)
                                       Activate(f)
                                       ' The node is searched by its key across the whole tree.
                                       ' SingleOrDefault gives Nothing when the node is absent and
                                       ' throws when two match.
                                       reopened = Find(Of TreeView)(f, "tvwEnterprise").Nodes.Find("DCORP\FS01", True).SingleOrDefault()
                                       f.Close()
                                   End Sub)
        Find(Of Button)(wizard, "cmdDomainList1").PerformClick()
        ' The server saved on the wizard's list must come back ticked when the dialog is reopened.
        Assert.True(reopened IsNot Nothing AndAlso reopened.Checked)
        wizard.Dispose()
    End Sub

    ''' <summary>F9's Scan Profiles Manager: New, a computers profile of that name with those computers, OK (its message box is the caller's to close), the manager closed.</summary>
    Friend Shared Sub MakeScanProfile(ByVal profile As String, ParamArray computers() As String)
        ' Every dialog opened here is collected so it can be disposed at the end.
        Dim opened As New List(Of Form)
        ' The watchers are nested. Once the manager shows, a watcher for the profile dialog is
        ' armed, then New opens it modally. When New returns, the manager is closed.
        WhenShown("frmScanProfileMgr", Sub(manager)
                                           opened.Add(manager)
                                           WhenShown("frmScanProfile", Sub(f)
                                                                           opened.Add(f)
                                                                           Find(Of TextBox)(f, "txtProfileName").Text = profile
                                                                           ' The first profile-type option is chosen, with each
                                                                           ' computer then typed and added one at a time.
                                                                           Find(Of RadioButton)(f, "_optProfileType_0").Checked = True
                                                                           For Each computer In computers
                                                                               Find(Of TextBox)(f, "txtComputer").Text = computer
                                                                               Find(Of Button)(f, "cmdAdd").PerformClick()
                                                                           Next
                                                                           Find(Of Button)(f, "cmdOk").PerformClick()
                                                                       End Sub)
                                           Find(Of Button)(manager, "cmdNew").PerformClick()
                                           manager.Close()
                                       End Sub)
        ' Opens the manager modally. It returns only after the nested watchers have closed the
        ' manager.
        DatabaseHelper.InvokeScanProfileMgr(DatabaseHelper.DialogStyle.ScanProfile)
        opened.ForEach(Sub(f) f.Dispose()) ' left to Mono's finaliser after the display has gone, they end the run with an error
    End Sub

    ' The hosts dialog's "Select Scan Profile".
    ''' <summary>Server report Shares, its servers from a scan profile of FS01 and WS01 (made in F9's Scan Profiles Manager) chosen in the hosts dialog: the task is saved and the scheduled run exports the shares of those two computers alone.</summary>
    <Fact>
    Public Sub PowerExport_ServersFromAScanProfile_ScheduledRunExportsJustItsComputersShares()
        AnswerMessageBoxes("Yes")
        ' Adding the test's own task name keeps the profile name unique between runs.
        Dim profile As String = "Two computers " & taskName
        MakeScanProfile(profile, "CORP\FS01", "CORP\WS01")
        Dim wizard = OpenPowerExport()
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Shares and Resources-Shares", True)(0))
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        WhenShown("frmEnterprise", Sub(f)
                                       Activate(f)
                                       ' Switches the hosts dialog to choosing a scan profile.
                                       ' FindStringExact gives -1 for a missing profile, which
                                       ' leaves no profile selected.
                                       Find(Of RadioButton)(f, "optScanOption1").PerformClick()
                                       Dim profiles = Find(Of ComboBox)(f, "cboScanProfiles")
                                       profiles.SelectedIndex = profiles.FindStringExact(profile)
                                       Find(Of Button)(f, "cmdOK").PerformClick()
                                       If f.Visible Then f.Close()
                                   End Sub)
        Find(Of Button)(wizard, "cmdDomainList1").PerformClick()
        ' The grid lists the profile by its name, not by its computers.
        Assert.Equal({profile}, Find(Of DataGridView)(wizard, "grdServers").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
        FillDeliveryAndSchedule(wizard, taskName, print:=True)
        ' The export folder is taken from the export path before Finish, with backslashes turned
        ' to forward slashes, plus a subfolder named after the task.
        Dim exportFolder As String = Path.Combine(wizard.txtExportPath.Text.Replace("\", "/"), taskName)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        Assert.Contains("Task created successfully.", messages)
        RunTaskPrinted(taskName)
        Dim html = Directory.GetFiles(exportFolder, "*.html", SearchOption.AllDirectories)
        ' The file names are sorted ordinally for a stable comparison. Exactly two files means
        ' only the profile's two computers were exported.
        Assert.Equal({"FS01-Shares and Resources-Shares.html", "WS01-Shares and Resources-Shares.html"}, html.Select(AddressOf Path.GetFileName).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
        Assert.Contains("Finance", System.IO.File.ReadAllText(html.First(Function(f) f.Contains("FS01"))))
    End Sub

    ''' <summary>Active Directory enumeration (slapd, SECURITY_LDAP_SERVER), CORP's credentials given: Add Domains takes CORP alone.</summary>
    <Fact>
    Public Sub HostsDialog_ActiveDirectoryMode_TakesOneDomain()
        InActiveDirectoryModeWithCorpCredentials(
            Sub()
                Dim wizard = OpenPowerExport()
                PickReportAndDomain(wizard)
                ' Adding CORP in this mode must not raise the single-domain warning.
                Assert.DoesNotContain("This evaluation version of NTFS Security Auditor generates reports for a single domain only.", messages)
                Assert.StartsWith("CORP", CStr(Find(Of DataGridView)(wizard, "grdDomains").Rows(0).Cells(0).Value))
                wizard.Dispose()
            End Sub)
    End Sub

    ' p001m: Active Directory mode, a ticked domain's servers for a server report; a typed account saved with a permissions task.
    ''' <summary>Active Directory mode (slapd, CORP's credentials given), server report Shares: CORP ticked gives the servers under its Domain Controllers / Servers/Workstations.</summary>
    <Fact>
    Public Sub HostsDialog_ActiveDirectoryMode_TickedDomain_GivesItsServers()
        InActiveDirectoryModeWithCorpCredentials(
            Sub()
                Dim wizard = OpenPowerExport()
                ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find("Shares and Resources-Shares", True)(0))
                Find(Of Button)(wizard, "cmdNext").PerformClick()
                WhenShown("frmEnterprise", Sub(f)
                                               Activate(f)
                                               ClickNode(Find(Of TreeView)(f, "tvwEnterprise").Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "CORP"))
                                               Find(Of Button)(f, "cmdOK").PerformClick()
                                               If f.Visible Then f.Close()
                                           End Sub)
                Find(Of Button)(wizard, "cmdDomainList1").PerformClick()
                ' The names are sorted before comparing, so the order in which directory servers
                ' are listed does not matter.
                Assert.Equal({"CORP\DC01", "CORP\FS01", "CORP\WS01"}, Find(Of DataGridView)(wizard, "grdServers").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).OrderBy(Function(x) x).ToArray())
                wizard.Dispose()
            End Sub)
    End Sub

    ''' <summary>Runs a test in Active Directory enumeration (slapd, SECURITY_LDAP_SERVER) with CORP's credentials given, the opened dialogs activated.</summary>
    Private Sub InActiveDirectoryModeWithCorpCredentials(ByVal body As Action)
        AnswerMessageBoxes("OK")
        ' HashSet.Add returns False for a form already seen, so each visible form is activated
        ' only once. frmEnterprise is left out because the tests' own watchers activate it.
        Dim activated As New HashSet(Of Form)
        Dim activator As New Timer With {.Interval = 200}
        AddHandler activator.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible AndAlso o.Name <> "frmEnterprise" AndAlso activated.Add(o)).ToList()
                                           Activate(f)
                                       Next
                                   End Sub
        ' The enumeration mode is shared program state. The Finally sets browser-service
        ' enumeration back and stops the activator even if the body fails.
        ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory
        Try
            ' The domain connection and the temp table both receive CORP's administrator
            ' credentials before any dialog enumerates the domain.
            ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.example.local", 0, False, "CORP\Administrator", False, "Connected", "P@ssw0rd", True)
            ADConnectionManager.SaveInTempTable("CORP", "CORP\Administrator", "P@ssw0rd", False)
            activator.Start()
            body()
        Finally
            activator.Dispose()
            ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService
        End Try
    End Sub

    ''' <summary>Power Export > Built-in Reports > Permissions, a report (of specific accounts: the account typed on the accounts page), \\FS01\Finance added on the folders page.</summary>
    Private Shared Function OpenPermissionsTaskOnFinance(ByVal report As String, ByVal account As String) As PowerExportForm
        Dim wizard = OpenPowerExport(PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS)
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes.Find(report, True)(0), tick:=False)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        ' With no account, the folder page follows step 1 directly. With an account, it is typed
        ' and added on the accounts page before Next.
        If account IsNot Nothing Then
            Find(Of TextBox)(wizard, "txtSpecifyAccountName").Text = account
            Find(Of Button)(wizard, "cmdSpecifyAccountName").PerformClick()
            Find(Of Button)(wizard, "cmdNext").PerformClick()
        End If
        wizard.txtFolderPath.Text = "\\FS01\Finance"
        wizard.cmdAddFolder.PerformClick()
        Return wizard
    End Function

    ''' <summary>Built-in Permissions, a report of specific accounts: an account typed on the accounts page is saved with the task and kept when the task is edited.</summary>
    <Fact>
    Public Sub BuiltinPermissionsPowerExport_AccountTyped_IsSavedWithTheTask()
        AnswerMessageBoxes("OK")
        Dim wizard = OpenPermissionsTaskOnFinance("Report222", "CORP\Finance")
        FillDeliveryAndSchedule(wizard, taskName)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        Assert.Contains("Task created successfully.", messages)
        ' The same query is checked after the task is saved and again after it is edited.
        Dim saved = "Select * from [tblAccountsList] where [TaskName] = " & Quotes(taskName) & " and [ReportID] = 'Report222' and [Account Name] = 'CORP\Finance'"
        Assert.True(mGlob.HasData(saved, StartupHelpers.GObj_DataHandler.DbName("Schedule")))
        Dim schedule As New ScheduleForm
        schedule.Show()
        Activate(schedule)
        ClickNode(Find(Of TreeView)(schedule, "tvwEnterprise").Nodes.Find(taskName, True)(0), tick:=False)
        ' Editing this task asks for the run-as password, so that dialog's watcher is armed before
        ' Edit Task is clicked.
        WhenShown("frmPassword", Sub(f)
                                     CType(f, frmPassword).txtPassword.Text = "secret"
                                     CType(f, frmPassword).txtConfirm.Text = "secret"
                                     CType(f, frmPassword).cmdOK.PerformClick()
                                 End Sub)
        WhenShown("frmPowerExport", Sub(f)
                                        Dim n = Find(Of Button)(f, "cmdNext")
                                        For i = 1 To 6
                                            If n.Text <> "&Finish" Then n.PerformClick()
                                        Next
                                        n.PerformClick()
                                    End Sub)
        Find(Of Button)(schedule, "cmdEditServ").PerformClick()
        schedule.Close()
        Assert.Contains(Quotes(taskName) & " has been updated.", messages)
        ' The account row must still exist after the edit's update has rewritten the task.
        Assert.True(mGlob.HasData(saved, StartupHelpers.GObj_DataHandler.DbName("Schedule")))
    End Sub

    ' p001n: Power Export on the SQL Server back end (stand-in folder of its own), Windows authentication.
    ''' <summary>A task made on SQL Server: its delivery options (export) are in the SQL store's InfotblScheduledReports.</summary>
    <Fact>
    Public Sub PowerExport_OnSqlServer_SavesTheTasksDeliveryRowInTheSqlStore()
        AnswerMessageBoxes("Yes")
        ' Each run gets its own folder for the SQL back end. It is deleted in the Finally.
        Dim sqlFolder As String = Path.Combine(Path.GetTempPath(), "p001n-sql-" & Guid.NewGuid().ToString("N"))
        Dim previous As String = Environment.GetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER")
        Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", sqlFolder)
        ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
        ADConnectionManager.SQLServerName = "localhost"
        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
        Try
            ' The four SQL stores have their tables checked before the wizard writes into them.
            For Each store In {"DomainList", "Reports", "TempScheduleInfo", "Schedule"}
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables(store)
            Next
            Dim wizard = OpenPowerExport()
            PickReportAndDomain(wizard)
            FillDeliveryAndSchedule(wizard, taskName)
            Find(Of Button)(wizard, "cmdNext").PerformClick()
            Assert.Contains("Task created successfully.", messages)
            ' The store is read as a SQLite file named after the machine, inside the folder given
            ' by the variable.
            Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(sqlFolder, "NTFSSecurityAuditor-" & Environment.MachineName & ".db"))
                cn.Open()
                Using cmd As New Mono.Data.Sqlite.SqliteCommand("SELECT [Export] FROM InfotblScheduledReports WHERE TaskName = @p", cn)
                    cmd.Parameters.AddWithValue("@p", taskName)
                    ' "Y" records that export was ticked on the delivery page.
                    Assert.Equal("Y", CStr(cmd.ExecuteScalar()))
                End Using
            End Using
        Finally
            ' The MDB default and the earlier folder variable are restored even when an assert
            ' fails.
            ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            Environment.SetEnvironmentVariable("SECURITY_SQLSERVER_FOLDER", previous)
            If Directory.Exists(sqlFolder) Then Directory.Delete(sqlFolder, True)
        End Try
    End Sub
    ''' <summary>Print ticked (CUPS's queue listed as a printer): the saved task, run as the task scheduler runs it (the name unquoted), prints the report's rows to the printer stand-in.</summary>
    <Fact>
    Public Sub PowerExport_WithPrint_ScheduledRunPrintsTheReportsRows()
        AnswerMessageBoxes("Yes")
        Dim wizard = OpenPowerExport()
        PickReportAndDomain(wizard)
        ' Print is only enabled when a printer is listed. The message explains the failure when
        ' none is.
        Assert.True(wizard.ChkPrint.Enabled, "no printer listed (CUPS queue)")
        FillDeliveryAndSchedule(wizard, taskName, print:=True)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        Assert.Contains("Task created successfully.", messages)
        ' Exactly one PDF must have been printed. It is read as text so the report's rows can be
        ' searched.
        Dim pdf As String = System.IO.File.ReadAllText(Assert.Single(RunTaskPrinted(taskName)), Text.Encoding.GetEncoding(28591))
        Assert.Contains("Finance", pdf)
        Assert.Contains("NETLOGON", pdf)
    End Sub

    ''' <summary>The saved task run as the task scheduler runs it (the name unquoted): the PDFs it printed to the printer stand-in.</summary>
    Friend Shared Function RunTaskPrinted(ByVal taskName As String) As String()
        ' Each run prints into its own new folder, so only this run's PDFs are returned.
        Dim printerFolder As String = Path.Combine(Path.GetTempPath(), "printer-" & Guid.NewGuid().ToString("N"))
        Dim bin As String = Path.GetDirectoryName(GetType(PowerExportForm).Assembly.Location)
        ' The scheduler program is run under mono with the task name appended unquoted. A name
        ' with a space, as every taskName here has, reaches it as two arguments.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(bin, "NTFSSecurityAuditorSchedule.exe") & """ " & taskName) With {.UseShellExecute = False}
        ' Set only in this child's environment. EnvironmentVariables takes effect because
        ' UseShellExecute is False.
        info.EnvironmentVariables("PELVERA_PRINTER_FOLDER") = printerFolder
        Using p As Process = Process.Start(info)
            ' WaitForExit returns False after 180000 ms, three minutes, which fails the test.
            Assert.True(p.WaitForExit(180000), "the scheduled task did not end")
        End Using
        ' GetFiles throws if the run never created the printer folder.
        Return Directory.GetFiles(printerFolder, "*.pdf", SearchOption.AllDirectories)
    End Function

    ''' <summary>Power Export > Built-in Reports > Shares and Resources, both reports on FS01, the criteria page left as it is (its text in criteria), export and print ticked, Finish: the task's export folder.</summary>
    Friend Shared Function SaveBuiltinSharesTaskOnFS01(ByVal name As String, ByRef criteria As String) As String
        Dim wizard = OpenPowerExport(PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS, "Shares and Resources")
        ' The Nodes indexer looks up a top-level node by its key only.
        ClickNode(Find(Of TreeView)(wizard, "tvwReports").Nodes("Shares and Resources"))
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        ' Each server report is selected in turn and given FS01 through its own hosts dialog.
        For Each report As TreeNode In Find(Of TreeView)(wizard, "tvwServerReports").Nodes
            ClickNode(report, tick:=False)
            ChooseFS01WhenHostsDialogShows()
            Find(Of Button)(wizard, "cmdDomainList1").PerformClick()
        Next
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        ' The criteria text is read as the page shows it, before any change.
        criteria = wizard.txtCriteriaDesc.Text
        FillDeliveryAndSchedule(wizard, name, print:=True)
        ' Computed before Finish, from the export path shown on the delivery page.
        SaveBuiltinSharesTaskOnFS01 = Path.Combine(wizard.txtExportPath.Text.Replace("\", "/"), name)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
    End Function

    ''' <summary>Built-in Shares and Resources, both reports on FS01, the criteria page left as it is: it shows the reports' default criteria, and the scheduled run exports (HTML) and prints FS01's shares.</summary>
    <Fact>
    Public Sub BuiltinSharesPowerExport_CriteriaLeftAsTheyAre_ScheduledRunExportsAndPrintsTheShares()
        AnswerMessageBoxes("Yes")
        Dim criteria As String = Nothing
        Dim exportFolder As String = SaveBuiltinSharesTaskOnFS01(taskName, criteria)
        Assert.Contains("'Folder Share'", criteria)
        Assert.Contains("Task created successfully.", messages)
        ' Both printed reports must contain the Finance share.
        Assert.Equal(2, RunTaskPrinted(taskName).Count(Function(pdf) System.IO.File.ReadAllText(pdf, Text.Encoding.GetEncoding(28591)).Contains("Finance")))
        Dim html = Directory.GetFiles(exportFolder, "*.html", SearchOption.AllDirectories)
        ' The two export files are named after the reports, not after the server.
        Assert.Equal({"List of Shares with permissions.html", "List of Shares.html"}, html.Select(AddressOf Path.GetFileName).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
        Assert.All(html, Sub(f) Assert.Contains("Finance", System.IO.File.ReadAllText(f)))
    End Sub

    ''' <summary>The permissions task saved (export and print ticked) and run as the task scheduler runs it: the HTML it exported.</summary>
    Private Function SaveAndRunTaskExport(ByVal wizard As PowerExportForm) As String
        ' Print is ticked too, but only the HTML export is returned. Exactly one HTML file must be
        ' found.
        FillDeliveryAndSchedule(wizard, taskName, print:=True)
        Dim exportFolder As String = Path.Combine(wizard.txtExportPath.Text.Replace("\", "/"), taskName)
        Find(Of Button)(wizard, "cmdNext").PerformClick()
        Assert.Contains("Task created successfully.", messages)
        RunTaskPrinted(taskName)
        Return System.IO.File.ReadAllText(Assert.Single(Directory.GetFiles(exportFolder, "*.html", SearchOption.AllDirectories)))
    End Function

    ' The runner's effective rights through a group (slapd serves CORP): alice's Modify on \\FS01\Finance comes from Finance.
    <Fact>
    Public Sub BuiltinEffectivePermissionsPowerExport_ScheduledRunExportsTheRightsThroughAGroup()
        AnswerMessageBoxes("Yes")
        ' Report224 is run for the typed account. "Delete" must appear among the rights exported.
        Assert.Contains("Delete", SaveAndRunTaskExport(OpenPermissionsTaskOnFinance("Report224", "CORP\alice")))
    End Sub

    ' Group membership ticked, the runner's Member of (slapd serves CORP): alice's row (her deny on Payroll) holds her directory groups.
    <Fact>
    Public Sub BuiltinFolderPermissionsPowerExport_ScheduledRunExportsTheMemberOfGroups()
        AnswerMessageBoxes("Yes")
        Dim wizard = OpenPermissionsTaskOnFinance("Report211", Nothing)
        ' Group membership is ticked after the folder page is filled and before the task is saved.
        wizard.chkIncludeMembership.Checked = True
        Dim html As String = SaveAndRunTaskExport(wizard)
        Assert.Contains("CN=Domain Users", html)
        Assert.Contains("CN=Finance", html)
    End Sub
End Class
