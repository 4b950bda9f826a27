' Stand-in for the maker's process status window in Pelvera.Office.Application.UI (not served by
' any registry): ProcessStatusUpdater, IProcessStatusUpdatable and their event args, written from
' the callers in 001, 002, 004 and 007.
' StartProcess shows a small modal status window (status text, progress bar, Cancel) and raises
' ProcessStart with the process name once the window is up; the handler runs on the UI thread and
' each OnProcessStatusUpdate repaints the window and lets a Cancel click through, which raises
' ProcessCancel. The window closes when the handler returns; an exception from it is rethrown to
' the caller of StartProcess.
Imports System.Drawing
Imports System.Windows.Forms
Imports WinFormsApplication = System.Windows.Forms.Application

Namespace Pelvera.Office.Application.UI

    Public Class ProcessStatusUpdateEventArgs
        Inherits EventArgs

        Public Sub New(ByVal statusText As String)
            Me.New(statusText, 0)
        End Sub

        Public Sub New(ByVal statusText As String, ByVal percentageCompleted As Integer)
            Me.StatusText = statusText
            Me.PercentageCompleted = percentageCompleted
        End Sub

        Public ReadOnly Property StatusText As String
        Public ReadOnly Property PercentageCompleted As Integer
    End Class

    Public Class ProcessStartEventArgs
        Inherits EventArgs

        Public Sub New(ByVal processName As String, ByVal argument As Object)
            Me.ProcessName = processName
            Me.Argument = argument
        End Sub

        Public ReadOnly Property ProcessName As String
        ''' <summary>The third argument of StartProcess.</summary>
        Public ReadOnly Property Argument As Object
    End Class

    Public Class ProcessCancelEventArgs
        Inherits EventArgs

        Public Sub New(ByVal processName As String)
            Me.ProcessName = processName
        End Sub

        Public ReadOnly Property ProcessName As String
    End Class

    ''' <summary>An object that reports the progress of a lengthy operation.</summary>
    Public Interface IProcessStatusUpdatable
        Sub OnProcessStatusUpdate(ByVal statusText As String)
        Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer)
        Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs)
    End Interface

    Public Class ProcessStatusUpdater
        Implements IProcessStatusUpdatable

        Private _window As StatusWindow
        Private _canCancel As Boolean
        Private _marqueeStyle As Boolean
        Private _showProgressBar As Boolean = True
        Private _processName As String = String.Empty
        Private _cancelled As Boolean

        Public Event ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs)
        Public Event ProcessCancel(ByVal sender As Object, ByVal e As ProcessCancelEventArgs)
        Public Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs) Implements IProcessStatusUpdatable.ProcessStatusUpdate

        Public Sub New(ByVal canCancel As Boolean)
            _canCancel = canCancel
        End Sub

        Public Property CanCancel() As Boolean
            Get
                Return _canCancel
            End Get
            Set(ByVal value As Boolean)
                _canCancel = value
                If _window IsNot Nothing Then _window.CancelButton.Enabled = value AndAlso Not _cancelled
            End Set
        End Property

        Public Property MarqueeStyle() As Boolean
            Get
                Return _marqueeStyle
            End Get
            Set(ByVal value As Boolean)
                _marqueeStyle = value
                If _window IsNot Nothing Then _window.Bar.Style = If(value, ProgressBarStyle.Marquee, ProgressBarStyle.Continuous)
            End Set
        End Property

        Public Property ShowProgressBar() As Boolean
            Get
                Return _showProgressBar
            End Get
            Set(ByVal value As Boolean)
                _showProgressBar = value
                If _window IsNot Nothing Then _window.Bar.Visible = value
            End Set
        End Property

        ''' <summary>The status window of the running process (owner for dialogs the process shows).</summary>
        Public ReadOnly Property UpdaterUI() As Form
            Get
                Return _window
            End Get
        End Property

        ''' <summary>Shows the status window and runs the named process through ProcessStart.</summary>
        Public Sub StartProcess(ByVal owner As IWin32Window, ByVal processName As String, ByVal argument As Object)
            Dim outer As StatusWindow = _window
            Dim outerName As String = _processName
            Dim failure As Exception = Nothing
            Dim window As New StatusWindow()
            _window = window
            _processName = processName
            _cancelled = False
            window.CancelButton.Enabled = _canCancel
            window.Bar.Style = If(_marqueeStyle, ProgressBarStyle.Marquee, ProgressBarStyle.Continuous)
            window.Bar.Visible = _showProgressBar
            AddHandler window.CancelButton.Click, AddressOf OnCancelClick
            AddHandler window.Shown,
                Sub()
                    window.Refresh()
                    Try
                        RaiseEvent ProcessStart(Me, New ProcessStartEventArgs(processName, argument))
                    Catch ex As Exception
                        failure = ex
                    Finally
                        window.Finished = True
                        ' Ends the modal loop (Mono leaves a dialog opened over another modal one open on Close here).
                        window.DialogResult = DialogResult.OK
                    End Try
                End Sub
            Try
                If owner Is Nothing Then window.StartPosition = FormStartPosition.CenterScreen
                window.ShowDialog(owner)
            Finally
                window.Dispose()
                _window = outer
                _processName = outerName
            End Try
            If failure IsNot Nothing Then Throw New ApplicationException(failure.Message, failure)
        End Sub

        Public Sub OnProcessStatusUpdate(ByVal statusText As String) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
            OnProcessStatusUpdate(statusText, -1)
        End Sub

        Public Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
            Dim window As StatusWindow = _window
            If window IsNot Nothing AndAlso Not window.IsDisposed Then
                If window.InvokeRequired Then
                    window.BeginInvoke(New Action(Of StatusWindow, String, Integer)(AddressOf ShowStatus), window, statusText, percentageCompleted)
                Else
                    ShowStatus(window, statusText, percentageCompleted)
                    ' The process runs on the UI thread: let the window paint and take a Cancel click.
                    WinFormsApplication.DoEvents()
                End If
            End If
            RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusUpdateEventArgs(statusText, Math.Max(percentageCompleted, 0)))
        End Sub

        ''' <summary>Marks the running process as cancelled; the window closes when the process returns.</summary>
        Public Sub CancelProcess()
            _cancelled = True
            If _window IsNot Nothing Then
                _window.CancelButton.Enabled = False
                _window.StatusLabel.Text = "Cancelling..."
            End If
        End Sub

        Private Shared Sub ShowStatus(ByVal window As StatusWindow, ByVal statusText As String, ByVal percentageCompleted As Integer)
            window.StatusLabel.Text = statusText
            If percentageCompleted >= 0 AndAlso window.Bar.Style <> ProgressBarStyle.Marquee Then
                window.Bar.Value = Math.Min(Math.Max(percentageCompleted, 0), 100)
            End If
            window.StatusLabel.Refresh()
        End Sub

        Private Sub OnCancelClick(ByVal sender As Object, ByVal e As EventArgs)
            If Not _canCancel OrElse _cancelled Then Return
            _window.CancelButton.Enabled = False
            RaiseEvent ProcessCancel(Me, New ProcessCancelEventArgs(_processName))
        End Sub

        ''' <summary>The status window: a label, a progress bar and a Cancel button.</summary>
        Private Class StatusWindow
            Inherits Form

            Friend ReadOnly StatusLabel As New Label()
            Friend ReadOnly Bar As New ProgressBar()
            Friend Shadows ReadOnly CancelButton As New Button()
            Friend Finished As Boolean

            Public Sub New()
                Text = "Please wait"
                FormBorderStyle = FormBorderStyle.FixedDialog
                ControlBox = False
                ShowInTaskbar = False
                StartPosition = FormStartPosition.CenterParent
                ClientSize = New Size(420, 110)
                StatusLabel.SetBounds(12, 12, 396, 36)
                Bar.SetBounds(12, 50, 396, 18)
                Bar.MarqueeAnimationSpeed = 30
                CancelButton.SetBounds(333, 76, 75, 25)
                CancelButton.Text = "Cancel"
                Controls.AddRange(New Control() {StatusLabel, Bar, CancelButton})
            End Sub

            Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
                ' Only the end of the process closes the window.
                If Not Finished Then e.Cancel = True
                MyBase.OnFormClosing(e)
            End Sub
        End Class
    End Class

End Namespace
