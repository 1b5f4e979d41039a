Namespace Tormevo.Model

    ''' <summary>
    ''' Vendors, their suppliers, investigations, trainings and inventory audits.
    ''' </summary>
    <ServiceContract()>
    Public Interface IVendorDataService

        ''' <summary>The file content of the inventory audit report; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetInventoryAuditReportContentById(ID As Integer) As Byte()

    End Interface

End Namespace
