Namespace Tormevo.Model
    ''' <summary>
    ''' IViolation Triggering Event record, as the view models read it.
    ''' </summary>
    Public Class IViolationTriggeringEvent
    End Class
End Namespace
