Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the inventory data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class InventoryDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IInventoryDataService)
        Implements Model.IInventoryDataService

        Public Sub New()
            MyBase.New("InventoryService")
        End Sub

        Public Function GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID As Integer) As Model.Address Implements Model.IInventoryDataService.GetOutreachOrganizationSitePhysicalAddress
            Return Service.GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID)
        End Function

        ' b1
        Public Function GetProductItemIssuance(ID As Integer) As Model.ProductItemIssuance Implements Model.IInventoryDataService.GetProductItemIssuance
            Return Service.GetProductItemIssuance(ID)
        End Function

        Public Function GetProductItemIssuancesForFamily(FamilyID As Integer) As List(Of Model.ProductItemIssuance) Implements Model.IInventoryDataService.GetProductItemIssuancesForFamily
            Return Service.GetProductItemIssuancesForFamily(FamilyID)
        End Function

        Public Function GetItemsCurrentlyIssued(FamilyID As Integer) As List(Of Model.ProductInventoryItemSearchResult) Implements Model.IInventoryDataService.GetItemsCurrentlyIssued
            Return Service.GetItemsCurrentlyIssued(FamilyID)
        End Function

    End Class

End Namespace
