' Holds a single shared instance that turns a context's Mode into its visibility flags and view
' mode; the instance is created on first read of Instance.
Option Explicit On

Public Class CalendarVisualModes
    Public Enum Modes
        Schedule
        ViewEvents
    End Enum

    Private Shared m_Instance As CalendarVisualModes = Nothing

    Private Sub New()

    End Sub

    Public Shared ReadOnly Property Instance() As CalendarVisualModes
        Get
            If m_Instance Is Nothing Then
                m_Instance = New CalendarVisualModes
            End If
            Return m_Instance
        End Get
    End Property

    ''' <summary>
    ''' Both modes show events in month view, and only Schedule shows appointments too; any other
    ''' Mode leaves the context unchanged.
    ''' </summary>
    Public Sub UpdateMode(Of T As CalendarInitialContextBase)(ByRef Context As T)
        Select Case Context.Mode
            Case Modes.Schedule
                Context.EventsVisible = True
                Context.AppointmentsVisible = True
                Context.ViewMode = CalendarViewMode.Month
            Case Modes.ViewEvents
                Context.EventsVisible = True
                Context.AppointmentsVisible = False
                Context.ViewMode = CalendarViewMode.Month
        End Select
    End Sub

End Class
