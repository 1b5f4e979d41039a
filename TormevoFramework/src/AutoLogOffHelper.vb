Imports System.Timers

''' <summary>
''' Runs an inactivity logoff with two timers that start together: the main timer fires
''' InitiateAutoLogOffEvent after AutoLogOffTimeInMinutes, and the warning timer fires
''' InitiateAutoLogOffWarningEvent a few minutes earlier. Set AutoLogOffTimeInMinutes before
''' StartAutoLogoffOption, because the intervals are computed from it when the timers are created.
''' ResetLogoffTimer restarts both countdowns, and it recreates the warning timer if that timer has
''' already fired. Each tick disables and clears its own timer, so each event is raised at most once
''' per start. Ticks and resets share timerLock.
''' </summary>
Public Class AutoLogOffHelper
    Private Shared _logOffTime As Integer
    Public Shared WarningMessageTime As Double
    Public Delegate Sub MakeAutoLogOff()

    Private Shared timerLock As New Object
    Private Shared _timer As Timers.Timer = Nothing
    Private Shared _warningtimer As Timers.Timer = Nothing
    Public Shared ApplicationAutologoffHandled As Boolean = False

    Public Shared Property AutoLogOffTimeInMinutes As Integer
        Get
            Return _logOffTime
        End Get

        Set(ByVal value As Integer)
            _logOffTime = value
        End Set
    End Property

    Public Shared Event InitiateAutoLogOffEvent As MakeAutoLogOff
    Public Shared Event InitiateAutoLogOffWarningEvent As MakeAutoLogOff

    Public Shared Sub StartAutoLogoffOption()
        InitializeTimer()
        ApplicationAutologoffHandled = False
    End Sub

    Public Shared Sub StopAutoLogoffOption()
        If _timer IsNot Nothing Then
            _timer.Enabled = False
            _timer = Nothing
        End If

        If _warningtimer IsNot Nothing Then
            _warningtimer.Enabled = False
            _warningtimer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Elapsed runs on a thread-pool thread, so subscribers to InitiateAutoLogOffEvent must marshal
    ''' any UI work themselves.
    ''' </summary>
    Private Shared Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Make sure that someone does not try and reset the _timer from another thread during the tick
        If _timer Is Nothing Then
            Exit Sub
        End If

        ' The check is repeated inside the lock because a reset or another tick may run between
        ' the first check and taking the lock.
        SyncLock timerLock
            If _timer IsNot Nothing Then
                _timer.Enabled = False
                _timer = Nothing

                RaiseEvent InitiateAutoLogOffEvent()
            End If
        End SyncLock
    End Sub

    Private Shared Sub WarningTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Make sure that someone does not try and reset the _timer from another thread during the tick
        If _warningtimer Is Nothing Then
            Exit Sub
        End If

        SyncLock timerLock
            If _warningtimer IsNot Nothing Then
                _warningtimer.Enabled = False
                _warningtimer = Nothing

                RaiseEvent InitiateAutoLogOffWarningEvent()
            End If
        End SyncLock
    End Sub

    Private Shared Sub InitializeTimer()
        If _timer IsNot Nothing Then
            Exit Sub
        End If

        _timer = New Timers.Timer

        '. convert to milliseconds
        _timer.Interval = AutoLogOffTimeInMinutes * 60 * 1000
        AddHandler _timer.Elapsed, AddressOf Timer_Tick

        _timer.Enabled = True

        '. call warning timer setup here
        InitializeWarningTimer()
    End Sub

    Private Shared Sub InitializeWarningTimer()
        If _warningtimer IsNot Nothing Then
            Exit Sub
        End If

        _warningtimer = New Timers.Timer
        '. default to warning 5 minutes before timeout
        WarningMessageTime = 5.0

        '. if the timer warning is about a quarter of the total time
        If AutoLogOffTimeInMinutes < 15 Then
            WarningMessageTime = (AutoLogOffTimeInMinutes * 0.25)
        End If

        '. convert to milliseconds
        _warningtimer.Interval = (AutoLogOffTimeInMinutes - WarningMessageTime) * 60 * 1000
        AddHandler _warningtimer.Elapsed, AddressOf WarningTimer_Tick

        _warningtimer.Enabled = True
    End Sub

    Public Shared Sub ResetLogoffTimer()
        SyncLock timerLock
            If _timer IsNot Nothing Then
                ' Turning Enabled off and on again restarts the countdown from the full interval.
                ' After the logoff timer has fired or been stopped, this does nothing.
                _timer.Enabled = False
                _timer.Enabled = True

                '. reset the warning timer
                ResetLogoffWarningTimer()
            End If
        End SyncLock
    End Sub

    Private Shared Sub ResetLogoffWarningTimer()
        SyncLock timerLock
            If _warningtimer IsNot Nothing Then
                _warningtimer.Enabled = False
                _warningtimer.Enabled = True
            Else
                ' The warning has already fired, so a fresh warning timer is created for the new
                ' countdown.
                InitializeWarningTimer()
            End If
        End SyncLock
    End Sub
End Class
