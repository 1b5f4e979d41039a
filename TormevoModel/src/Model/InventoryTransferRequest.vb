Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Transfer Request record, as the view models read it.
    ''' </summary>
    Public Class InventoryTransferRequest
        Inherits ModelBase

        Public Property FromWarehouseID As Integer?
        Public Property RequestAppUserID As Integer
        Public Property RequestDate As Date
        Public Property ApprovalDate As Date
        Public Property ctInventoryTransferRequestStatusID As Integer
        Public Property FamilyID As Integer
        Public Property InventoryTransferRequestProducts As String
        Public Property ApprovalAppUserID As Integer
        Public Property CommentThreadID As Integer?
        Public Property SingleOrMultipleProduct As Product
        Public Property ProductTypeID As Integer
        Public Property ParentInventoryTransferRequestID As Integer
        Public Property ctInventoryTransferRequestSubmitToTypeID As Integer
        Public Property FamilyName As String
        Public Property InventoryTransferRequestStatusName As String
        Public Property ToWarehouseID As Integer


        Public Shared Function SearchInventoryTransferRequests(ToLocationWarehouseId As Integer, FromLocationWarehouseId As Integer, StatusId As Integer, Arg3 As Integer?, ProductTypeId As Integer) As List(Of InventoryTransferRequestResult)
            Return DataServicesFactory.GetInventoryDataService().SearchInventoryTransferRequests(ToLocationWarehouseId, FromLocationWarehouseId, StatusId, Arg3, ProductTypeId)
        End Function

        Public Property FromWarehouse As Object
    End Class
End Namespace
