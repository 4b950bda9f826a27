' Creates, edits and checks scheduled report tasks through a late-bound scheduler object, which
' each routine creates by ProgID and gives the same ScheduleHandle. SaveTask adds the task if
' needed, then writes the account, the command line, the schedule type, the dates and the repeat
' settings, and commits them with the scheduler's own SaveTask. IsTaskNameValid and IsTaskExists
' decide whether a task exists by whether calling Job on the name raises an error. CheckTaskName
' instead lists the saved tasks and compares names. ValidDayofMonth needs no scheduler and only
' checks dates. Three of the five routines run under On Error Resume Next, so their failures show
' only through explicit Err.Number checks.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NTFSAuditorManager
Imports NTFSSecurityAuditorCommon
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Module DatabaseHelper

    ''' <summary>
    ''' strMode "Create" adds the task before editing it, and any other value edits an existing task
    ''' of the same name. The result starts as True and becomes False only at the Err.Number checks,
    ''' each of which logs the error (except the final save check) and resets the cursor.
    ''' </summary>
    Public Function SaveTask(ByRef strMode As String, ByRef ATaskInfo As ScheduledTaskSettings) As Boolean
        On Error Resume Next

        SaveTask = True
        Err.Clear()
        Dim objScheduleTask As Object
        Dim objTaskOptions As Object
        Dim objSchedule As Object

        objScheduleTask = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        If Err.Number <> 0 Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask")
            Cursor.Current = Cursors.Default
            SaveTask = False
            Exit Function
        End If
        ' Every scheduler object in this module gets this same handle before it is used.
        objScheduleTask.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

        Dim arg2 As String
        Dim vntArgs, vntArgs1, vntArgs2 As Object
        Dim lArg1, lArg2 As Integer

        If strMode = "Create" Then
            arg2 = ATaskInfo.m_strTaskName
            objScheduleTask.AddTask(ATaskInfo.m_strTaskName)
            If Err.Number <> 0 Then
                WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask")
                Cursor.Current = Cursors.Default
                SaveTask = False
                Exit Function
            End If
        End If

        objTaskOptions = objScheduleTask.EditTask(ATaskInfo.m_strTaskName)
        ' The account and password are written only when RunAs is set and the password is neither
        ' "." nor blank. Otherwise the task keeps whatever account it already has.
        If ATaskInfo.m_strRunAs <> "" Then
            If ATaskInfo.m_strPassword <> "." And Len(Trim(ATaskInfo.m_strPassword)) > 0 Then
                objTaskOptions.Account = ATaskInfo.m_strRunAs
                arg2 = ATaskInfo.m_strRunAs
                objTaskOptions.Password = ATaskInfo.m_strPassword
                arg2 = ATaskInfo.m_strPassword
            End If
        End If

        ' The application path and parameters are written only on create or when the task is
        ' flagged as re-created, so a plain edit keeps the existing command line.
        If strMode = "Create" Or ATaskInfo.m_blnIsReCreated = True Then
            objTaskOptions.ApplicationName = ProgramFilePath(SCHEDULER_NAME, True)
            objTaskOptions.Parameters = ATaskInfo.m_strTaskParameters
        End If

        ' Clearing here discards errors from EditTask and the account and application settings, so
        ' the check after the schedule block reflects only the schedule calls.
        Err.Clear()
        objSchedule = objTaskOptions.EditSchedule(1)

        ' Each type feeds different task fields into the schedule. For MONTHLY_DOW the weekdays
        ' value goes in before the run-week value. For IDLE_TIME the one interval value is passed
        ' as both arguments of SetTaskIdleTime.
        Select Case ATaskInfo.m_lScheduleType
            Case SCHEDULE_TYPE.DAILY
                objSchedule.SetDaysInterval(ATaskInfo.m_varvnInterval)
                vntArgs1 = ATaskInfo.m_varvnInterval
            Case SCHEDULE_TYPE.WEEKLY
                objSchedule.SetWeekInfo(ATaskInfo.m_varvnInterval, ATaskInfo.m_varvmsMax)
                vntArgs1 = ATaskInfo.m_varvnInterval
                vntArgs = ATaskInfo.m_varvmsMax
            Case SCHEDULE_TYPE.MONTHLY_DATE
                lArg1 = ATaskInfo.m_varvnInterval
                vntArgs = ATaskInfo.m_varMonthsSel
                objSchedule.SetMonthlyDateInfo(lArg1, vntArgs)
            Case SCHEDULE_TYPE.MONTHLY_DOW
                lArg1 = ATaskInfo.m_lRunWeek
                lArg2 = ATaskInfo.m_lWeekDays
                vntArgs2 = ATaskInfo.m_varMonthsSel
                objSchedule.SetMonthlyDOWInfo(lArg2, lArg1, vntArgs2)
            Case SCHEDULE_TYPE.ONCE
                objSchedule.ScheduleType = SCHEDULE_TYPE.ONCE
            Case SCHEDULE_TYPE.WHEN_SYS_BOOT
                objSchedule.ScheduleType = SCHEDULE_TYPE.WHEN_SYS_BOOT
            Case SCHEDULE_TYPE.WHEN_LOGON
                objSchedule.ScheduleType = SCHEDULE_TYPE.WHEN_LOGON
            Case SCHEDULE_TYPE.IDLE_TIME
                objSchedule.ScheduleType = SCHEDULE_TYPE.IDLE_TIME
                lArg1 = ATaskInfo.m_varvnInterval
                objTaskOptions.SetTaskIdleTime(lArg1, lArg1)
        End Select

        ' Only the date-driven types get a start, an end and a repeat. Boot, logon and idle
        ' schedules skip this block.
        Select Case ATaskInfo.m_lScheduleType
            Case SCHEDULE_TYPE.DAILY, SCHEDULE_TYPE.WEEKLY, SCHEDULE_TYPE.MONTHLY_DATE, SCHEDULE_TYPE.MONTHLY_DOW, SCHEDULE_TYPE.ONCE
                arg2 = VB6.Format(ATaskInfo.m_strStartDate, "mm/dd/yyyy")
                objSchedule.StartDate = arg2
                arg2 = ATaskInfo.m_strStartTime
                objSchedule.StartTime = arg2

                If ATaskInfo.m_blnEndDate Then
                    arg2 = VB6.Format(ATaskInfo.m_strEndDate, "mm/dd/yyyy")
                    objSchedule.EndDate = arg2
                Else
                    ' An empty string is written when there is no end date.
                    objSchedule.EndDate = ""
                End If
                If ATaskInfo.m_blnRepeat Then
                    objSchedule.SetRepeatTask(ATaskInfo.m_varRepeatDur, ATaskInfo.m_varRepeatCnt, ATaskInfo.m_lRepeatFlag)
                    vntArgs1 = ATaskInfo.m_varRepeatDur
                    vntArgs = ATaskInfo.m_varRepeatCnt
                    lArg1 = ATaskInfo.m_lRepeatFlag
                    objSchedule.SetRepeatTask(vntArgs1, vntArgs, lArg1)
                Else
                    ' Zeros are passed when repeating is off, which replaces any repeat settings
                    ' left from an earlier save.
                    objSchedule.SetRepeatTask(0, 0, 0)
                End If
        End Select

        If Err.Number <> 0 Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask")
            Cursor.Current = Cursors.Default
            SaveTask = False
            Exit Function
        End If

        ' Err is cleared here so that only the error from SaveTask decides the
        ' warning shown below.
        Err.Clear()
        ' An error here still leaves the task added in create mode. The function returns False and
        ' shows a warning about account information instead of logging.
        objScheduleTask.SaveTask()

        If Err.Number <> 0 Then
            SaveTask = False
            If strMode = "Create" Then
                MsgBox("The new task has been created, but may not run because the account information could not be set." + vbCrLf + "The specific error is:" + vbCrLf + Err.Description + vbCrLf, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Else
                MsgBox("The task may not run because the account information could not be set." + vbCrLf + "The specific error is:" + vbCrLf + Err.Description + vbCrLf, MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            End If
        End If

        ' These references are released only on this path, because every early Exit Function
        ' leaves before reaching them.
        objScheduleTask = Nothing
        objTaskOptions = Nothing
        objSchedule = Nothing

    End Function


    ''' <summary>
    ''' An empty or Nothing name is rejected with a message. Only in "Create" mode is the name also
    ''' rejected when Job finds an existing task. If the scheduler cannot be created, the error is
    ''' logged and cleared. The Job call on Nothing then raises an error, so the name is treated as
    ''' valid.
    ''' </summary>
    Public Function IsTaskNameValid(ByRef strTaskName As Object, Optional ByVal strMode As String = "Create") As Boolean

        On Error Resume Next
        Dim objScheduleTask, objTaskOptions As Object

        IsTaskNameValid = True
        If Len(strTaskName) = 0 Then
            IsTaskNameValid = False
            MsgBox("Enter a name for the Task.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
            Exit Function
        End If

        If strMode = "Create" Then
            objScheduleTask = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
            objScheduleTask.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

            If Err.Number <> 0 Then
                WriteToLog(Err.Number, Err.Description, "ModGlob", "IsTaskNameValid")
                Err.Clear()
            End If
            Err.Clear()
            objTaskOptions = objScheduleTask.Job(strTaskName)
            If Err.Number = 0 Then
                IsTaskNameValid = False
                MsgBox("The Task Name that you have specified already exists.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
                Exit Function
            End If
        End If

        objScheduleTask = Nothing
        objTaskOptions = Nothing

    End Function

    ''' <summary>
    ''' Returns False when a saved task matches the name and True otherwise. The flag is set to True
    ''' before any scheduler call, so an exception anywhere (no scheduler, a Nothing task list or a
    ''' Nothing entry) is swallowed and also yields True.
    ''' </summary>
    Public Function CheckTaskName(ByRef strtaskname As Object) As Boolean

        Dim blnFlag As Boolean = False
        Dim varObj As New Object
        Dim oScheduler As Object
        Dim savedTasks() As Object

        Dim savedTaskName As String
        Dim savedTask As Object
        Dim lCount As Integer
        Dim strTaskVal As String = String.Empty

        Try
            blnFlag = True
            oScheduler = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
            oScheduler.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"
            savedTasks = oScheduler.GetTasks(varObj)
            strTaskVal = strtaskname.ToString()
            For Each savedTask In savedTasks
                savedTaskName = String.Empty
                savedTaskName = CType(savedTask, String)
                ' Replace removes ".job" wherever it appears and matches case, so "Weekly.job"
                ' becomes "Weekly" while a ".JOB" suffix stays. The comparison below then ignores
                ' case, so "Weekly" matches "weekly".
                savedTaskName = Trim(savedTaskName.Replace(".job", ""))
                savedTaskName = savedTaskName.ToLower()
                strTaskVal = strTaskVal.ToLower()
                lCount = 0
                lCount = String.Compare(strTaskVal, savedTaskName, True)
                If lCount = 0 Then
                    blnFlag = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            'Do Nothing
        Finally
            oScheduler = Nothing
        End Try
        CheckTaskName = blnFlag
    End Function
    ''' <summary>
    ''' strMonthsSel is a "|"-separated list of month tokens. The result is True as soon as one
    ''' token forms a date with the day in the current year. An empty or blank selection returns
    ''' False without a message.
    ''' </summary>
    Public Function ValidDayofMonth(ByRef strMonthsSel As String, ByRef strDayofMonth As Short) As Boolean

        Dim ncntr As Short
        Dim strtokens() As String
        Dim strDate As String
        Dim nFlag As Boolean

        ValidDayofMonth = False
        nFlag = False

        If Len(Trim(strMonthsSel)) = 0 Then
            Exit Function
        End If

        nFlag = True

        Dim nMinMonthIdx As Short = 0
        Dim nMaxMonthIdx As Short = 0

        strtokens = Split(strMonthsSel, "|")
        nMinMonthIdx = 0
        nMaxMonthIdx = UBound(strtokens)

        ncntr = nMinMonthIdx

        While ncntr <= nMaxMonthIdx
            ' The string is built day first, as day/month/year. For day 30 with "2|4" the tries
            ' are "30/2/<year>" and then "30/4/<year>", and IsDate alone decides which are
            ' accepted.
            strDate = strDayofMonth & "/" & Trim(strtokens(ncntr)) & "/" & Year(Now)
            If IsDate(strDate) Then
                Exit While
            End If
            ncntr = ncntr + 1
        End While

        ' ncntr passes UBound only when the loop ran out without Exit While, meaning no month
        ' accepted the day.
        If ncntr > UBound(strtokens) Then
            nFlag = False
            MsgBox("The day of the month specified does not occur in any of the months specified.", MsgBoxStyle.Exclamation, "NTFS Security Auditor")
        End If

        ValidDayofMonth = nFlag

    End Function

    ''' <summary>
    ''' Returns True only when Job on the name raises no error. An empty name returns False at once.
    ''' If the scheduler cannot be created, the error is logged, the Job call on Nothing fails, and
    ''' the result stays False.
    ''' </summary>
    Public Function IsTaskExists(ByRef strTaskName As String) As Boolean

        On Error Resume Next
        Dim objScheduleTask, objTaskOptions As Object

        IsTaskExists = False
        If Len(strTaskName) = 0 Then
            Exit Function
        End If

        Err.Clear()
        objScheduleTask = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        objScheduleTask.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

        If Err.Number <> 0 Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "IsTaskExists")
            Err.Clear()
        End If
        Err.Clear()
        objTaskOptions = objScheduleTask.Job(strTaskName)
        If Err.Number = 0 Then
            IsTaskExists = True
        End If

        objScheduleTask = Nothing
        objTaskOptions = Nothing

    End Function

End Module
End Namespace
