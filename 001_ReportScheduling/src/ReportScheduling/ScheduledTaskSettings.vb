' Holds the settings for one scheduled task as public fields that other code fills in and reads
' directly. A new instance starts from the same cleared state that Reset_Renamed produces, because
' the constructor reaches it through InitializeDefaults.
Namespace ReportScheduling
    Friend Class ScheduledTaskSettings


        Public m_strTaskName As String      ' Create scheduletask name property
        Public m_varMonthsSel As Object
        Public m_strStartDate As String
        Public m_blnEndDate As Boolean
        Public m_strEndDate As String
        Public m_blnRepeat As Boolean
        Public m_varRepeatCnt As Object
        Public m_varRepeatDur As Object
        Public m_lRepeatFlag As Integer
        Public m_strPassword As String      ' Create scheduletask Password property
        Public m_strRunAs As String         ' create scheduletask RunAs property
        Public m_strStartTime As String
        Public m_lScheduleType As Integer
        Public m_varvnInterval As Object
        Public m_varvmsMax As Object
        Public m_lRunWeek As Integer
        Public m_lWeekDays As Integer
        Public m_blnIsReCreated As Boolean
        Public m_strTaskParameters As String

        ''' <summary>
        ''' Clears every field so an instance can be reused: strings become empty, Object fields
        ''' Nothing, numbers 0 and flags False.
        ''' </summary>
        Public Sub Reset_Renamed()
            Me.m_strTaskName = "" : Me.m_varMonthsSel = Nothing
            Me.m_strStartDate = "" : Me.m_blnEndDate = False
            Me.m_strEndDate = "" : Me.m_blnRepeat = False
            Me.m_varRepeatCnt = Nothing : Me.m_varRepeatDur = Nothing
            Me.m_lRepeatFlag = 0 : Me.m_strPassword = ""
            Me.m_strRunAs = "" : Me.m_strStartTime = ""
            Me.m_lScheduleType = 0
            Me.m_varvnInterval = Nothing : Me.m_varvmsMax = Nothing
            Me.m_lRunWeek = 0 : Me.m_lWeekDays = 0 : Me.m_blnIsReCreated = False
            Me.m_strTaskParameters = ""
        End Sub

        Private Sub InitializeDefaults()
            Me.Reset_Renamed()
        End Sub

        ''' <summary>
        ''' Construction and reset share one path, so a field added to Reset_Renamed is cleared in
        ''' both cases.
        ''' </summary>
        Public Sub New()

            Me.InitializeDefaults()
        End Sub
    End Class
End Namespace
