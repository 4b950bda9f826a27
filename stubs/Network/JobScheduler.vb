' Stand-in for the product's COM server NTFSSecAudScheduleMgr.JobScheduler, a wrapper of Windows'
' Task Scheduler. Tasks are kept in one XML file, SECURITY_TASKS_FILE
' (default: ScheduledTasks.xml in the user's application-data folder, Security/), so the list
' survives a restart. Running a task is what the scheduler would do: start its ApplicationName with
' its Parameters (README: the command to run one by hand).
Imports System.IO

Namespace NTFSSecAudScheduleMgr

    <System.Runtime.InteropServices.ProgId("NTFSSecAudScheduleMgr.JobScheduler")>
    Public Class JobScheduler

        Public Const TasksFileVariable As String = "SECURITY_TASKS_FILE"

        Public Property ScheduleHandle As String = ""

        Private ReadOnly _pending As New Dictionary(Of String, Job)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The tasks file in use.</summary>
        Public Shared ReadOnly Property TasksFile() As String
            Get
                Dim p As String = Environment.GetEnvironmentVariable(TasksFileVariable)
                If String.IsNullOrEmpty(p) Then p = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Security", "ScheduledTasks.xml")
                Return p
            End Get
        End Property

        Private Shared Function Load() As XDocument
            If File.Exists(TasksFile) Then Return XDocument.Load(TasksFile)
            Return New XDocument(New XElement("Tasks"))
        End Function

        Private Shared Function Find(ByVal doc As XDocument, ByVal taskName As String) As XElement
            Return doc.Root.Elements("Task").FirstOrDefault(Function(t) String.Equals(CStr(t.Attribute("name")), taskName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>A new task of that name, saved by SaveTask; an existing name is an error, as in Windows.</summary>
        Public Sub AddTask(ByVal taskName As String)
            If Find(Load(), taskName) IsNot Nothing OrElse _pending.ContainsKey(taskName) Then Throw New IOException("The task " & taskName & " already exists.")
            _pending(taskName) = New Job(New XElement("Task", New XAttribute("name", taskName)))
        End Sub

        ''' <summary>The settings of a new or saved task to change; SaveTask writes them.</summary>
        Public Function EditTask(ByVal taskName As String) As Job
            If Not _pending.ContainsKey(taskName) Then _pending(taskName) = Job(taskName)
            Return _pending(taskName)
        End Function

        ''' <summary>Writes the tasks added or edited through this object to the tasks file.</summary>
        Public Sub SaveTask()
            Dim doc As XDocument = Load()
            For Each j As Job In _pending.Values
                Dim old As XElement = Find(doc, j.Name)
                If old IsNot Nothing Then old.Remove()
                doc.Root.Add(New XElement(j.Element))
            Next
            Directory.CreateDirectory(Path.GetDirectoryName(TasksFile))
            doc.Save(TasksFile)
            _pending.Clear()
        End Sub

        Public Sub DeleteTask(ByVal taskName As String)
            Dim doc As XDocument = Load()
            Dim t As XElement = Find(doc, taskName)
            If t Is Nothing Then Throw New FileNotFoundException("The task " & taskName & " does not exist.")
            t.Remove()
            doc.Save(TasksFile)
        End Sub

        ''' <summary>A saved task; an unknown name raises an error (callers test Err.Number).</summary>
        Public Function Job(ByVal taskName As String) As Job
            Dim t As XElement = Find(Load(), taskName)
            If t Is Nothing Then Throw New FileNotFoundException("The task " & taskName & " does not exist.")
            Return New Job(t)
        End Function

        ''' <summary>True when a task of that name is saved.</summary>
        Public Function TaskExists(ByVal taskName As String) As Boolean
            Return Find(Load(), taskName) IsNot Nothing
        End Function

        ''' <summary>True while a process runs the task's program with its parameters (read from /proc on this machine).</summary>
        Public Function IsTaskRunning(ByVal taskName As String) As Boolean
            Dim t As XElement = Find(Load(), taskName)
            If t Is Nothing OrElse Not Directory.Exists("/proc") Then Return False
            Dim app As String = Path.GetFileName(If(CStr(t.Attribute("application")), "").Replace("\"c, "/"c))
            Dim params As String = If(CStr(t.Attribute("parameters")), "")
            If app = "" Then Return False
            Return My.RunningPrograms.ProcessesWhere(Function(args) args.Any(Function(a) a.EndsWith(app, StringComparison.OrdinalIgnoreCase)) AndAlso (params = "" OrElse String.Join(" ", args).Contains(params))).Count > 0
        End Function

        ''' <summary>Names of the saved tasks as the Tasks folder shows them ("name.job").</summary>
        Public Function GetTasks(Optional ByRef varTasks As Object = Nothing) As Object()
            Dim names() As Object = Load().Root.Elements("Task").Select(Function(t) CObj(CStr(t.Attribute("name")) & ".job")).ToArray()
            varTasks = names
            Return names
        End Function

    End Class

    ''' <summary>One task's settings: run-as account, program, parameters, triggers, idle time.</summary>
    Public Class Job

        Friend ReadOnly Element As XElement

        Friend Sub New(ByVal e As XElement)
            Element = e
        End Sub

        Private Property Value(ByVal name As String) As String
            Get
                Return If(CStr(Element.Attribute(name)), "")
            End Get
            Set(ByVal v As String)
                Element.SetAttributeValue(name, v)
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Value("name")
            End Get
        End Property

        Public Property Account As String
            Get
                Return Value("account")
            End Get
            Set(ByVal v As String)
                Value("account") = v
            End Set
        End Property

        ''' <summary>Taken and not kept: the tasks file holds no passwords.</summary>
        Public WriteOnly Property Password As String
            Set(ByVal v As String)
            End Set
        End Property

        Public Property ApplicationName As String
            Get
                Return Value("application")
            End Get
            Set(ByVal v As String)
                Value("application") = v
            End Set
        End Property

        Public Property Parameters As String
            Get
                Return Value("parameters")
            End Get
            Set(ByVal v As String)
                Value("parameters") = v
            End Set
        End Property

        Public Sub SetTaskIdleTime(ByVal idleMinutes As Object, ByVal deadlineMinutes As Object)
            Value("idle") = CStr(idleMinutes) : Value("idleDeadline") = CStr(deadlineMinutes)
        End Sub

        Public Sub GetTaskIdleTime(ByRef idleMinutes As Object, ByRef deadlineMinutes As Object)
            idleMinutes = Val(Value("idle")) : deadlineMinutes = Val(Value("idleDeadline"))
        End Sub

        ''' <summary>Trigger number index (1-based), made when missing.</summary>
        Public Function EditSchedule(ByVal index As Integer) As TaskSchedule
            Dim triggers As List(Of XElement) = Element.Elements("Trigger").ToList()
            While triggers.Count < index
                Dim t As New XElement("Trigger", New XAttribute("type", "0"), New XAttribute("interval", "1"))
                Element.Add(t)
                triggers.Add(t)
            End While
            Return New TaskSchedule(triggers(index - 1))
        End Function

        ''' <summary>Trigger number index (1-based) of a saved task.</summary>
        Public Function Schedule(ByVal index As Integer) As TaskSchedule
            Dim t As XElement = Element.Elements("Trigger").ElementAtOrDefault(index - 1)
            If t Is Nothing Then Throw New ArgumentOutOfRangeException("index", "The task has no trigger " & index & ".")
            Return New TaskSchedule(t)
        End Function

        ''' <summary>The triggers as the Tasks folder describes them.</summary>
        Public Function GetSchedules(Optional ByRef varSchedules As Object = Nothing) As String()
            Dim texts() As String = Element.Elements("Trigger").Select(Function(t) New TaskSchedule(t).Description).ToArray()
            If texts.Length = 0 Then texts = New String() {"Disabled"}
            varSchedules = texts
            Return texts
        End Function

    End Class

    ''' <summary>One trigger: type (0 daily, 1 weekly, 2 monthly by date, 3 monthly by day of week, 4 once, 5 at start-up, 6 at logon, 7 when idle), dates, time, repetition.</summary>
    Public Class TaskSchedule

        Private ReadOnly _e As XElement

        Friend Sub New(ByVal e As XElement)
            _e = e
        End Sub

        Private Property Value(ByVal name As String) As String
            Get
                Return If(CStr(_e.Attribute(name)), "")
            End Get
            Set(ByVal v As String)
                _e.SetAttributeValue(name, v)
            End Set
        End Property

        Public Property ScheduleType As Integer
            Get
                Return CInt(Val(Value("type")))
            End Get
            Set(ByVal v As Integer)
                Value("type") = CStr(v)
            End Set
        End Property

        Public Property StartDate As String
            Get
                Return Value("startDate")
            End Get
            Set(ByVal v As String)
                Value("startDate") = v
            End Set
        End Property

        Public Property StartTime As String
            Get
                Return Value("startTime")
            End Get
            Set(ByVal v As String)
                Value("startTime") = v
            End Set
        End Property

        Public Property EndDate As String
            Get
                Return Value("endDate")
            End Get
            Set(ByVal v As String)
                Value("endDate") = v
            End Set
        End Property

        Public Sub SetDaysInterval(ByVal days As Object)
            ScheduleType = 0 : Value("interval") = CStr(days)
        End Sub

        Public Sub GetDaysInterval(ByRef days As Object)
            days = Val(Value("interval"))
        End Sub

        Public Sub SetWeekInfo(ByVal weeks As Object, ByVal days As Object)
            ScheduleType = 1 : Value("interval") = CStr(weeks) : Value("days") = CStr(days)
        End Sub

        Public Sub GetWeekInfo(ByRef weeks As Object, ByRef days As Object)
            weeks = Val(Value("interval")) : days = Value("days")
        End Sub

        Public Sub SetMonthlyDateInfo(ByVal day As Object, ByVal months As Object)
            ScheduleType = 2 : Value("interval") = CStr(day) : Value("months") = CStr(months)
        End Sub

        Public Sub GetMonthlyDateInfo(ByRef day As Object, ByRef months As Object)
            day = Val(Value("interval")) : months = Value("months")
        End Sub

        Public Sub SetMonthlyDOWInfo(ByVal weekDays As Object, ByVal runWeek As Object, ByVal months As Object)
            ScheduleType = 3 : Value("days") = CStr(weekDays) : Value("week") = CStr(runWeek) : Value("months") = CStr(months)
        End Sub

        Public Sub GetMonthlyDOWInfo(ByRef runWeek As Object, ByRef weekDays As Object, ByRef months As Object)
            runWeek = Val(Value("week")) : weekDays = Val(Value("days")) : months = Value("months")
        End Sub

        Public Sub SetRepeatTask(ByVal duration As Object, ByVal count As Object, ByVal flags As Object)
            Value("repeatDuration") = CStr(duration) : Value("repeatCount") = CStr(count) : Value("repeatFlags") = CStr(flags)
        End Sub

        Public Sub GetRepeatTask(ByRef count As Object, ByRef duration As Object, ByRef flags As Object)
            count = Val(Value("repeatCount")) : duration = Val(Value("repeatDuration")) : flags = Val(Value("repeatFlags"))
        End Sub

        ''' <summary>"At 10:00 every 1 day(s), starting 12/14/2026" and the like.</summary>
        Friend ReadOnly Property Description As String
            Get
                Dim at As String = "At " & StartTime & " "
                Dim starting As String = If(StartDate = "", "", ", starting " & StartDate)
                Select Case ScheduleType
                    Case 0 : Return at & "every " & Value("interval") & " day(s)" & starting
                    Case 1 : Return at & "every " & Value("interval") & " week(s) on " & Value("days") & starting
                    Case 2 : Return at & "on day " & Value("interval") & " of " & Value("months") & starting
                    Case 3 : Return at & "on week " & Value("week") & ", days " & Value("days") & " of " & Value("months") & starting
                    Case 4 : Return at & "on " & StartDate
                    Case 5 : Return "Run at system startup"
                    Case 6 : Return "Run at user logon"
                    Case Else : Return "Run when idle"
                End Select
            End Get
        End Property

    End Class

End Namespace
