Namespace Tormevo.Model

    ''' <summary>
    ''' Inventory, outreach organizations and their sites.
    ''' </summary>
    ''' <remarks>The operations the view models call all carry model entities; they join as the entities do.</remarks>
    <ServiceContract()>
    Public Interface IInventoryDataService

    End Interface

End Namespace
