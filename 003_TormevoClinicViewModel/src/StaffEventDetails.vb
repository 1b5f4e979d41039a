''' <summary>
''' Details of a staff event (meeting) opened from a master calendar: its time, place and staff.
''' AppointmentsScheduledOrCancelled tells the calendar to refresh.
''' </summary>
Public Class StaffEventDetails
    Inherits ViewModelBase

    Public Event AppointmentsScheduledOrCancelled(ByVal Outcome As ManageAppointmentsOutcome, ByVal DesiredSelectedDate As DateTime?)
    Public Event OnWICStaffSearchClicked(ByVal IsCompleted As Boolean)
End Class
