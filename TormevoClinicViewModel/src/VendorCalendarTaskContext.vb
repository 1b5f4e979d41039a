' A task context whose selected date starts as today when it is constructed.
Imports System.Linq.Expressions


Public Class VendorCalendarTaskContext
    Inherits CalendarTaskContextBase

    Public Sub New()
        Me.SelectedDate = Date.Today
    End Sub
End Class
