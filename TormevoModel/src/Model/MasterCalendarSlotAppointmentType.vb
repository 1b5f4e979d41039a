Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Slot Appointment Type record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarSlotAppointmentType
        Public Property AppointmentType As AppointmentType
        Public Property AppointmentTypeID As Integer
    End Class
End Namespace
