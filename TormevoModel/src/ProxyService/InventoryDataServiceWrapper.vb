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

    End Class

End Namespace
