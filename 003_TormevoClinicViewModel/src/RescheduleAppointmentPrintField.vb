''' <summary>
''' The fields printed for one family on the notice of appointments rescheduled in mass.
''' </summary>
Public Class RescheduleAppointmentPrintField
    Inherits ViewModelBase
End Class
