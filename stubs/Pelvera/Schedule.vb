' Stand-in for the maker's task scheduler helpers in Pelvera.Office.Application.Schedule (not
' served by any registry; the Windows Task Scheduler is Windows-only), written from 007's
' CleanupView. It asks the task scheduler stand-in NTFSSecAudScheduleMgr.JobScheduler (stubs/Network)
' through CreateObject, as the product's own code reaches it.
Namespace Pelvera.Office.Application.Schedule

    Public NotInheritable Class ScheduleTaskSettings

        Private Sub New()
        End Sub

        Private Shared Function Scheduler() As Object
            Return CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
        End Function

        ''' <summary>True when the scheduler holds a task of that name.</summary>
        Public Shared Function IsTaskExists(ByVal taskName As String, ByVal checkRunning As Boolean) As Boolean
            Dim exists As Boolean = CBool(Scheduler().TaskExists(taskName))
            If exists AndAlso checkRunning Then Return IsTaskRunning(taskName)
            Return exists
        End Function

        ''' <summary>True while the task's program is running.</summary>
        Public Shared Function IsTaskRunning(ByVal taskName As String) As Boolean
            Return CBool(Scheduler().IsTaskRunning(taskName))
        End Function
    End Class

End Namespace
