''' <summary>
''' Screen that updates an appointment type.
''' </summary>
Public Class UpdateAppointmentType
    Inherits ViewModelBase
End Class
