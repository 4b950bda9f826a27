' Copies one scheduled task's stored data between the schedule store and the temporary schedule
' store, in the direction that strMoveDataTo gives. The method picks source and destination names
' for the active back end (MDB file or SQL) and derives three flags from the task's type and
' report category. It then calls the matching MDB or SQL helper for each data group in a fixed
' order: export info, task settings and, for non-standard tasks only, criteria, optional custom
' data and report settings. Every helper receives the same source and destination pair, so all
' steps copy in the same direction.
Imports NTFSAuditorCommon

Namespace ReportScheduling
Partial Module DatabaseHelper
    Public Sub MoveDataForTaskEx(ByVal strMoveDataTo As String, ByRef ScheduledTaskInfo As ScheduledTask)
        'This function to use while saving the temp and schedule data
        Dim IsReportWithUser As Boolean
        Dim DBSource, DbDestination As String
        Dim ResourceNameSource, ResourceNameDestination As String
        Dim TaskName As String
        Dim HasCustomData As Boolean

        Dim IsStandardType As Boolean
        Dim IsScheduledTaskInfo As Boolean

        ' Resource names are filled only on the SQL path when moving to Temp; in every other case
        ' the SQL helpers receive these empty strings.
        ResourceNameSource = String.Empty
        ResourceNameDestination = String.Empty

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            ' Only the exact value "Temp" copies Schedule into TempScheduleInfo; any other value,
            ' including Nothing, copies TempScheduleInfo into Schedule.
            If strMoveDataTo = "Temp" Then
                DBSource = StartupHelpers.GObj_DataHandler.DbName("Schedule")
                DbDestination = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                DBSource = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
                DbDestination = StartupHelpers.GObj_DataHandler.DbName("Schedule")
            End If
        Else
            If strMoveDataTo = "Temp" Then
                DBSource = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")
                ResourceNameSource = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
                DbDestination = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                ResourceNameDestination = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            Else
                DBSource = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                DbDestination = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")
            End If
        End If

        With ScheduledTaskInfo

            TaskName = .TaskName
            HasCustomData = .HasCustomData

            ' Flags not set here keep their default of False, so a standard task in neither of the
            ' two categories checked below ends with all three flags False.
            If .TaskType = NTFSAuditorCommon.mGlob.TaskTypeEnum.TaskTypeStandard Then
                IsStandardType = True
                IsScheduledTaskInfo = False
                IsReportWithUser = False
            End If
            ' This test runs after the type test and does not depend on it, so a permissions
            ' report sets IsScheduledTaskInfo to True even for a standard task.
            If .ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                IsScheduledTaskInfo = True
                IsReportWithUser = False
            End If

            ' Example: a standard task in DOMAIN_USER_RESOURCE_REPORTS ends with IsStandardType
            ' True, IsScheduledTaskInfo False and IsReportWithUser True.
            If .ScheduledReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                IsReportWithUser = True
            End If
        End With

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            MoveExportInfoOfReportsForTaskMdb(strMoveDataTo, DBSource, DbDestination, IsStandardType, TaskName)
        Else
            MoveExportInfoOfReportsForTaskSql(strMoveDataTo, DBSource, DbDestination, IsStandardType, ResourceNameSource, ResourceNameDestination, TaskName)
        End If

        If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
            SaveTaskSettingsMdb(strMoveDataTo, DBSource, DbDestination, IsStandardType, TaskName, IsScheduledTaskInfo, IsReportWithUser)
        Else
            SaveTaskSettings(strMoveDataTo, DBSource, DbDestination, IsStandardType, ResourceNameSource, ResourceNameDestination, TaskName, IsScheduledTaskInfo, IsReportWithUser)
        End If

        ' Only non-standard tasks carry criteria, custom data and report settings; standard tasks
        ' skip all three steps.
        If Not IsStandardType Then
            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                MoveCriteriaInfoOfReportsForTaskMDB(strMoveDataTo, DBSource, DbDestination, TaskName)
            Else
                MoveCriteriaInfoOfReportsForTaskSQL(strMoveDataTo, DBSource, DbDestination, TaskName)
            End If

            ' Custom data moves only when the task reports having some, and these helpers are not
            ' given the task name.
            If HasCustomData Then
                If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                    MoveCustomDataForTaskMDB(strMoveDataTo, DBSource, DbDestination)
                Else
                    MoveCustomDataForTaskSQL(strMoveDataTo, DBSource, DbDestination)
                End If
            End If

            If NTFSAuditorCommon.ADConnectionManager.BackEndDatabase = NTFSAuditorCommon.mGlob.DatabaseOption.MDB Then
                MoveReportSettingsForTask(strMoveDataTo, DBSource, DbDestination, TaskName, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection)
            Else
                MoveSettingsInfoOfPermissionsReportForTaskSql(strMoveDataTo, DBSource, DbDestination, TaskName, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection)
            End If
        End If
        ' Restores the cursor that was switched to the wait cursor at the start.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
End Module
End Namespace
