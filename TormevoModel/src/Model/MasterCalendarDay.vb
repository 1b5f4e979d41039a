Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Day record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarDay
    End Class
End Namespace
