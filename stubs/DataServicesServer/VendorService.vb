''' <summary>
''' Stand-in for the vendor service: inventory audit report files kept in the store.
''' </summary>
Public Class VendorService
    Implements IVendorDataService

    Public Function GetInventoryAuditReportContentById(ID As Integer) As Byte() Implements IVendorDataService.GetInventoryAuditReportContentById
        Dim content As Byte() = Nothing
        InventoryAuditReports.TryGetValue(ID, content)
        Return content
    End Function

End Class
