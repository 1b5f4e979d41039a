Namespace Tormevo.Model

    ''' <summary>
    ''' Inventory, outreach organizations and their sites.
    ''' </summary>
    <ServiceContract()>
    Public Interface IInventoryDataService

        ''' <summary>The physical address of the outreach organization site; Nothing when none.</summary>
        <OperationContract()>
        Function GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID As Integer) As Address

    End Interface

End Namespace
