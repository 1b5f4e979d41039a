Namespace Tormevo.Model

    ''' <summary>
    ''' App user calendar criteria: what a user chose to show on a clinic's master calendar, with the
    ''' appointment types kept as its details.
    ''' </summary>
    Public Class AppUserCalendarCriteria
        Inherits ModelBase

        Public Property AppUserID As Integer
        Public Property ClinicID As Integer
        Public Property ShowAppointments As Boolean
        Public Property ShowNutritionEduc As Boolean
        Public Property ShowStaffEvents As Boolean
        Public Property AppUserCalendarCriteriaDetails As New List(Of AppUserCalendarCriteriaDetail)

    End Class

End Namespace
