Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment record, as the view models read it.
    ''' </summary>
    Public Class Appointment
        Inherits ModelBase

    End Class

End Namespace
