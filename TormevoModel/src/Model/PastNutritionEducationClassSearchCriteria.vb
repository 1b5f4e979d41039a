Namespace Tormevo.Model
    ''' <summary>
    ''' Past Nutrition Education Class Search Criteria record, as the view models read it.
    ''' </summary>
    Public Class PastNutritionEducationClassSearchCriteria
        Inherits AppointmentSearchCriteriaBase

        Public Property AppointmentStatusIDs As List(Of Integer)
        Public Property FamilyID As Integer
    End Class
End Namespace
