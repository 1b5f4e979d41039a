Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Appointment reschedule reason lookup item.
    ''' </summary>
    Public Class AppointmentRescheduleReason
        Inherits LookupBase

        Public Property IsClinic As Boolean

    End Class

End Namespace
