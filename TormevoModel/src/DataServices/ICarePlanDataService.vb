Namespace Tormevo.Model

    ''' <summary>
    ''' Care plans and nutrition education.
    ''' </summary>
    <ServiceContract()>
    Public Interface ICarePlanDataService

        <OperationContract()>
        Function GetNutritionEducationTopics() As List(Of NutritionEducationTopic)

    End Interface

End Namespace
