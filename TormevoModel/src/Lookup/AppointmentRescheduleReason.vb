Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Appointment reschedule reason lookup item.
    ''' </summary>
    Public Class AppointmentRescheduleReason
        Inherits LookupBase

    End Class

End Namespace
