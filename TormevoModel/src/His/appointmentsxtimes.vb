Namespace Tormevo.Model.His
    ''' <summary>
    ''' appointmentsxtimes record: one of the person's appointments, listed as it arrives.
    ''' </summary>
    Public Class appointmentsxtimes
    End Class
End Namespace
