Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Day Clinic Hour record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarDayClinicHour
    End Class
End Namespace
