Namespace ReportScheduling
    ''' <summary>
    ''' Schedule types of a task, as PowerExportForm and ArchiveExportForm store them in
    ''' ScheduledTaskSettings.m_lScheduleType and CreateScheduledTask hands them to the job scheduler.
    ''' </summary>
    Public Enum SCHEDULE_TYPE
        DAILY = 0
        WEEKLY = 1
        MONTHLY_DATE = 2
        MONTHLY_DOW = 3
        ONCE = 4
        WHEN_SYS_BOOT = 5
        WHEN_LOGON = 6
        IDLE_TIME = 7
    End Enum

    ''' <summary>
    ''' The task being created or edited in the Power Export and Archive wizards (gTaskSettings).
    ''' Mode is "Create" or "Edit"; MoveDataForTaskEx copies the task's rows by TaskName.
    ''' </summary>
    Friend Class ScheduledTask
        Public Mode As String
        Public TaskName As String
        Public TaskType As NTFSAuditorCommon.mGlob.TaskTypeEnum
        Public TaskExportFormat As String
        Public ScheduledReportCategory As PowerExportForm.ReportCategory
        Public HasCustomData As Boolean
        Public HasReportRequiringUsersListSelection As Boolean
        Public HasReportRequiringSharesListSelection As Boolean
        Public IsDirty As Boolean
        Public TaskError As Boolean

        Public Sub New()
            Initialize()
        End Sub

        Public Sub Initialize()
            Mode = String.Empty : TaskName = String.Empty
            TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeUnknown
            ' TaskExportFormat is kept: Scheduled Tasks reads it before Initialize to pick the wizard.
            ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown
            HasCustomData = False : HasReportRequiringUsersListSelection = False
            HasReportRequiringSharesListSelection = False
            IsDirty = False : TaskError = False
        End Sub
    End Class

    ''' <summary>
    ''' Export, print and e-mail settings and the criteria of one report in a task, filled and read
    ''' by the wizards' SaveToSettings / LoadFromSettings and by CriteriaSettingsForm.
    ''' </summary>
    Friend Class ReportExportSettings
        Public ReportName As String
        Public ExportReport As Boolean
        Public PrintReport As Boolean
        Public EmailReport As Boolean
        Public ExportPath As String
        Public ExportFormat As String
        Public PrinterName As String
        Public SentAddress As String
        Public DisplayName As String
        Public EmailFormat As String
        Public SMTPServer As String
        Public FromAddress As String
        Public MailSubject As String
        Public MailBody As String
        Public IsZip As Boolean
        Public Criteria1 As String
        Public Criteria2 As String
        Public CriteriaDesc As String
        Public CustomGroupsList As String
        Public IsDirty As Boolean

        Public Sub New()
            Initialize()
        End Sub

        Public Sub Initialize()
            ' A new task exports as the wizards' own new report rows do (SaveScheduledReport): HTML
            ' into the data folder's Export folder.
            ReportName = String.Empty : ExportPath = NTFSAuditorCommon.mGlob.CurrentPath("Export", True) : ExportFormat = "HTML"
            PrinterName = String.Empty : SentAddress = String.Empty : DisplayName = String.Empty
            EmailFormat = String.Empty : SMTPServer = String.Empty : FromAddress = String.Empty
            MailSubject = String.Empty : MailBody = String.Empty
            Criteria1 = String.Empty : Criteria2 = String.Empty : CriteriaDesc = String.Empty
            CustomGroupsList = String.Empty
            ExportReport = False : PrintReport = False : EmailReport = False
            IsZip = False : IsDirty = False
        End Sub
    End Class
End Namespace
