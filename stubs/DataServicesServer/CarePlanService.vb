''' <summary>
''' Stand-in for the care plan service: nutrition education topics kept in the store.
''' </summary>
Public Class CarePlanService
    Implements ICarePlanDataService

    Public Function GetNutritionEducationTopics() As List(Of NutritionEducationTopic) Implements ICarePlanDataService.GetNutritionEducationTopics
        Return Table(Of NutritionEducationTopic).All()
    End Function

End Class
