Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Appointment cancel reason lookup item.
    ''' </summary>
    Public Class AppointmentCancelReason
        Inherits LookupBase

    End Class

End Namespace
