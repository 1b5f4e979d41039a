Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the vendor data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class VendorDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IVendorDataService)
        Implements Model.IVendorDataService

        Public Sub New()
            MyBase.New("VendorService")
        End Sub

        Public Function GetInventoryAuditReportContentById(ID As Integer) As Byte() Implements Model.IVendorDataService.GetInventoryAuditReportContentById
            Return Service.GetInventoryAuditReportContentById(ID)
        End Function

    End Class

End Namespace
