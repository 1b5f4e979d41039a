Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment asset record, as the view models read it.
    ''' </summary>
    Public Class AppointmentAsset
        Inherits ModelBase

    End Class

End Namespace
