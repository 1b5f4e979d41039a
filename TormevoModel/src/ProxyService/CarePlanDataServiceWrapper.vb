Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the care plan data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class CarePlanDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ICarePlanDataService)
        Implements Model.ICarePlanDataService

        Public Sub New()
            MyBase.New("CarePlanService")
        End Sub

        Public Function GetNutritionEducationTopics() As List(Of Model.NutritionEducationTopic) Implements Model.ICarePlanDataService.GetNutritionEducationTopics
            Return Service.GetNutritionEducationTopics()
        End Function

    End Class

End Namespace
