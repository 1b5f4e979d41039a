''' <summary>
''' GetTask returns a new test task context set to day view on the moment one day from now, with
''' events hidden and appointments visible.
''' </summary>
Public Class CalendarTestTaskContext
    Inherits CalendarTaskContextBase

    Public Sub New()
    End Sub

End Class

Public Class CalendarTestTaskEngine
    Inherits CalendarTaskEngine

    Public Sub New()
    End Sub

    Public Shared Function GetTask() As CalendarTestTaskContext
        Dim NT As New CalendarTestTaskContext()

        With NT
            .CalendarTaskContextOptions.ViewMode = CalendarViewMode.Day

            .SelectedDate = Now.AddDays(1)
            .EventsVisible = False
            .AppointmentsVisible = True
        End With


        Return NT
    End Function

End Class
