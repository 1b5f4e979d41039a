''' <summary>
''' Task context for the state and local agency staff event calendar. GetTaskContext builds
''' contexts through this constructor, so SelectedDate starts at today.
''' </summary>
Public Class StaffEventCalendarTaskContext
    Inherits CalendarTaskContextBase

    Public Sub New()
        Me.SelectedDate = Date.Today
    End Sub
End Class
