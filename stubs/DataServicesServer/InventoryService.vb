''' <summary>
''' Stand-in for the inventory service: outreach organization sites' physical addresses kept in the store.
''' </summary>
Public Class InventoryService
    Implements IInventoryDataService

    Public Function GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID As Integer) As Address Implements IInventoryDataService.GetOutreachOrganizationSitePhysicalAddress
        Dim address As Address = Nothing
        SitePhysicalAddresses.TryGetValue(OutreachOrganizationSiteID, address)
        Return address
    End Function

End Class
