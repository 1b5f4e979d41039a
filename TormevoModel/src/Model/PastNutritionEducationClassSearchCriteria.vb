Namespace Tormevo.Model
    ''' <summary>
    ''' Past Nutrition Education Class Search Criteria record, as the view models read it.
    ''' </summary>
    Public Class PastNutritionEducationClassSearchCriteria
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property ClinicID As Integer
        Public Property AppointmentStatusIDs As List(Of Integer)
        Public Property FamilyID As Integer
        ''' <summary>Start and end of the searched range, as the classes' StartTime and EndTime are compared with them.</summary>
        Public Property SearchStartTime As Date
        Public Property SearchEndTime As Date
    End Class
End Namespace
