Namespace Tormevo.Model
    ''' <summary>
    ''' Month End Close Clinic record, as the view models read it.
    ''' </summary>
    Public Class MonthEndCloseClinic
    End Class
End Namespace
