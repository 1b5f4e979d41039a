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

' b1
    Public Function GetProductItemIssuance(ID As Integer) As ProductItemIssuance Implements IInventoryDataService.GetProductItemIssuance
        Return Table(Of ProductItemIssuance).Find(ID)
    End Function

    Public Function GetProductItemIssuancesForFamily(FamilyID As Integer) As List(Of ProductItemIssuance) Implements IInventoryDataService.GetProductItemIssuancesForFamily
        Return Table(Of ProductItemIssuance).Where(Function(i) i.FamilyID = FamilyID)
    End Function

    Public Function GetItemsCurrentlyIssued(FamilyID As Integer) As List(Of ProductInventoryItemSearchResult) Implements IInventoryDataService.GetItemsCurrentlyIssued
        Return Table(Of ProductItemIssuance).Where(Function(i) i.FamilyID = FamilyID AndAlso Not i.ActualReturnDate.HasValue).Select(Function(i)
            Dim item = Table(Of Item).Find(i.ItemID)
            Return New ProductInventoryItemSearchResult With {.ItemID = i.ItemID, .ProductIssuanceID = i.ID, .ItemQuantityIssued = 1,
                .ItemName = item?.Name, .ProductID = If(item?.Product IsNot Nothing, item.Product.ID, 0)}
        End Function).ToList()
    End Function

End Class
