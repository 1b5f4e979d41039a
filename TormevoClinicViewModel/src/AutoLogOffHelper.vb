''' <summary>
''' Signs an idle user out: InitiateAutoLogOffWarningEvent is raised WarningMessageTime minutes
''' before the AutoLogOffTimeInMinutes of inactivity are up, InitiateAutoLogOffEvent when they are.
''' Navigation and the warning's OK start the count again (ResetLogoffTimer). Both events are
''' raised on a timer thread.
''' </summary>
Public NotInheritable Class AutoLogOffHelper

    Private Shared ReadOnly s_Lock As New Object
    Private Shared s_WarningTimer As Threading.Timer
    Private Shared s_LogOffTimer As Threading.Timer

    Private Sub New()
    End Sub

    Public Shared Property AutoLogOffTimeInMinutes As Integer = 20

    Public Shared Event InitiateAutoLogOffEvent()
    Public Shared Event InitiateAutoLogOffWarningEvent()

    ''' <summary>Minutes of warning before the sign-out: 5, or less when the time-out itself is shorter.</summary>
    Public Shared ReadOnly Property WarningMessageTime As Integer
        Get
            Return Math.Max(Math.Min(5, AutoLogOffTimeInMinutes - 1), 0)
        End Get
    End Property

    Public Shared Sub StartAutoLogoffOption()
        SyncLock s_Lock
            StopAutoLogoffOption()
            s_WarningTimer = New Threading.Timer(Sub(state) RaiseEvent InitiateAutoLogOffWarningEvent(), Nothing, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            s_LogOffTimer = New Threading.Timer(Sub(state) RaiseEvent InitiateAutoLogOffEvent(), Nothing, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            ResetLogoffTimer()
        End SyncLock
    End Sub

    Public Shared Sub StopAutoLogoffOption()
        SyncLock s_Lock
            s_WarningTimer?.Dispose()
            s_LogOffTimer?.Dispose()
            s_WarningTimer = Nothing
            s_LogOffTimer = Nothing
        End SyncLock
    End Sub

    ''' <summary>Starts the count of idle minutes again; nothing happens while the option is off.</summary>
    Public Shared Sub ResetLogoffTimer()
        SyncLock s_Lock
            If s_LogOffTimer Is Nothing Then Return
            Dim logOffAfter As TimeSpan = TimeSpan.FromMinutes(AutoLogOffTimeInMinutes)
            s_WarningTimer.Change(logOffAfter - TimeSpan.FromMinutes(WarningMessageTime), Threading.Timeout.InfiniteTimeSpan)
            s_LogOffTimer.Change(logOffAfter, Threading.Timeout.InfiniteTimeSpan)
        End SyncLock
    End Sub

End Class
