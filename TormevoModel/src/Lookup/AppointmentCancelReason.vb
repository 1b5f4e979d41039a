Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Appointment cancel reason lookup item.
    ''' </summary>
    Public Class AppointmentCancelReason
        Inherits LookupBase

        Public Property IsClinic As Boolean

    End Class

End Namespace
