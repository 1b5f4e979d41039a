Namespace Tormevo.Model

    ''' <summary>
    ''' Food benefits: food categories, UPCs, food instruments, participation and EBT cards.
    ''' </summary>
    ''' <remarks>The operations the view models call all carry model entities; they join as the entities do.</remarks>
    <ServiceContract()>
    Public Interface IFoodDataService

    End Interface

End Namespace
