''' <summary>
''' One appointment being rescheduled in mass, with the new appointment and its comments.
''' </summary>
Public Class RescheduleInMassAppointmentItem
    Inherits ViewModelBase
End Class
