Namespace Tormevo.Model

    ''' <summary>
    ''' Care plans and nutrition education.
    ''' </summary>
    ''' <remarks>The operations the view models call all carry model entities; they join as the entities do.</remarks>
    <ServiceContract()>
    Public Interface ICarePlanDataService

    End Interface

End Namespace
