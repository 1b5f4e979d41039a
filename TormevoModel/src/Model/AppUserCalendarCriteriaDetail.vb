Namespace Tormevo.Model

    ''' <summary>
    ''' One appointment type a user keeps selected in the clinic master calendar's filter.
    ''' </summary>
    Public Class AppUserCalendarCriteriaDetail
        Inherits ModelBase

        Public Property AppUserCalendarCriteriaID As Integer
        Public Property AppointmentTypeID As Integer

    End Class

End Namespace
