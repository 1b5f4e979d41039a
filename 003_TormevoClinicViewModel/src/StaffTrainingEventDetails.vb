''' <summary>
''' Details of a staff training event opened from the vendor training calendar.
''' </summary>
Public Class StaffTrainingEventDetails
    Inherits ViewModelBase

    Public Event AppointmentsScheduledOrCancelled(ByVal Outcome As ManageAppointmentsOutcome, ByVal DesiredSelectedDate As Date?)
End Class
